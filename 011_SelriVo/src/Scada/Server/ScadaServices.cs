/*
 * Implements the per-client service endpoint of a SCADA server. Each client channel gets its own
 * instance holding a Session, and most operations first check that the session exists, then that a
 * user is logged in and often that a plant is open, before working on the shared static Server
 * object under one of its locks. The expected call order is CreateSession (or CreateLocalSession),
 * Login, OpenPlant, then the alarm, group, write, trend, scheduler and file operations, and
 * finally ClosePlant, Logout and CloseSession. Live tag values go out through OPCNet groups
 * created here, whose DataChanged events OnDataChanged pushes to the client's callback channel.
 * Trend downloads are paged: QueryTrend stores a ServerTrendState in this instance, and repeated
 * DownloadTrend2 calls consume it until EndData is reported.
 */
using System;
using System.Xml;
using System.IO;
using System.Text;
using System.Data;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Net;
using System.Net.Sockets;
using System.Net.NetworkInformation;
using Scada.Server.NameSpace;
using Scada.Server.Security;
using Scada.Server.Alarms;
using SelriVo.IO.OPCNet;
using SelriVo.IO.OPCNet.Namespace;
using SelriVo.DataLogger;
using SelriVo.IO.Drivers.Protocols;
using Scada.Server.Configurations;
using System.Text.RegularExpressions;
using SelriVo.IO.Drivers;
using Scada.Server.FileSystem;
using SelriVo.Runtime;

namespace Scada.Server
{
    /// <summary>
    /// WCF creates one instance per client session, and with Multiple concurrency it may run
    /// several calls on that instance at once. Shared server data is guarded by Server's locks. The
    /// per-instance trend states are only touched while DataLogger.DBSyncro is held.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.PerSession,
    ConcurrencyMode = ConcurrencyMode.Multiple)]
    class ScadaServices : IScadaServices, IClientAccessPolicy
    {

        #region Internal Members

        /// <summary>
        /// The session made by CreateSession or CreateLocalSession. It is null before that and
        /// again after CloseSession. Most service methods test it first and return Failed, or do
        /// nothing, when it is null.
        /// </summary>
        internal Session m_session;     // sessione del client 

        /// <summary>
        /// Per-instance number taken from the static counter when the instance is built.
        /// CreateGroup puts it into group names, so different instances using the same client
        /// handle get different group names.
        /// </summary>
        private int mUniqueID;

        /// <summary>
        /// Counter shared by all instances. Each constructor copies the current value and then
        /// increments it, so the first instance gets 0, the next 1, and so on.
        /// </summary>
        static int mhandles = 0;


        /// <summary>
        /// Exposes m_session; the file-system methods reach the open plant through it.
        /// </summary>
        internal Session Session
        {
            get { return m_session; }
            set { m_session = value; }
        }

        // Reversed Service Interface (Callback channel) 

        internal IScadaServicesCallbacks m_client;          // client actual callback interface

        /// <summary>
        /// Set by OnDataChanged when starting a callback throws. From then on OnDataChanged drops
        /// every update for this instance, and no code here clears the flag again.
        /// </summary>
        private bool m_clientFaulted;                       // set if callback has failed

        /// <summary>
        /// Paging state for trend downloads, keyed by ServerTrendState.ID. QueryTrend adds entries
        /// and purges those older than five minutes; DownloadTrend2 removes an entry once its data
        /// is exhausted.
        /// </summary>
        private Dictionary<int, ServerTrendState> m_trendstates;     // temporary servers trend states tokens

        #endregion Internal Members

        #region Constructor

        /// <summary>
        /// Starts with no session, no callback channel and no trend states; CreateSession fills in
        /// the session and the callback.
        /// </summary>
        public ScadaServices()
        {
            m_trendstates = new Dictionary<int, ServerTrendState>();

            m_client = null;
            m_clientFaulted = false;

            m_session = null;

            mUniqueID = mhandles;
            mhandles++;
        }

        #endregion Constructor

        #region Public Methods

        /// <summary>
        /// Text console reserved for Admin users. The first word selects the action, and the word
        /// count must match that action exactly. A recognised command with bad arguments still
        /// returns Success, with an error message in output. Failed comes back only when an
        /// exception escapes, or when ping throws. A session without an Admin user gets
        /// UnhautorizedUser and empty output.
        /// </summary>
        public ServiceResult ExecuteCommand(string command, out string output)
        {
            output = "";

            // One check covers every command; a session with no user is treated like a non-admin.
            if (m_session != null && m_session.User != null && m_session.User.Category == User.SecurityCategories.Admin)
            {
                try
                {
                    // Splitting on single spaces means two spaces in a row give an empty word.
                    // That changes the word count, so the line can fall through to the
                    // unknown-command message.
                    char[] separator = { ' ' };
                    string[] split = command.Split(separator);

                    string c = split[0].ToLower().ToString();

                    // 'ver server' (words compared in lower case) returns the version of the
                    // running server assembly as its dotted version string.
                    if (c == "ver" && split[1].ToLower().ToString() == "server")
                    {
                        output = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
                        return ServiceResult.Success;
                    }

                    // 'ping host' sends one ICMP echo. A successful reply gives output such as
                    // 'host:12ms' with the round-trip time; any other status gives 'host:'
                    // followed by the status name. A PingException returns Failed instead of
                    // Success.
                    if (c == "ping" && split.Length == 2)
                    {
                        using (Ping pingServer = new Ping())
                        {
                            try
                            {
                                PingReply pingReply = pingServer.Send(split[1]);

                                if (pingReply.Status == IPStatus.Success)
                                {
                                    output = split[1] + ":" + pingReply.RoundtripTime.ToString() + "ms";
                                }
                                else
                                {
                                    output = split[1] + ":" + pingReply.Status.ToString();
                                }
                            }
                            catch (PingException PE)
                            {
                                return ServiceResult.Failed;

                            }

                        }
                        return ServiceResult.Success;

                    }


                    // 'listening host port' tests whether a TCP connection can be opened, using
                    // the first address that DNS returns for the host. Any failure is reported as
                    // 'not exists' with Success, including a resolution error or a non-numeric
                    // port.
                    if (c == "listening" && split.Length == 3)
                    {

                        using (TcpClient tcpc = new TcpClient())
                        {
                            try
                            {

                                // Only AddressList[0] is tried, so a host with several addresses
                                // is judged by the first one alone.
                                IPAddress address = Dns.GetHostEntry(split[1]).AddressList[0];

                                tcpc.Connect(address, Convert.ToInt32(split[2]));

                                output = split[1] + ":" + split[2] + " Client exists";
                                tcpc.Close();
                            }
                            catch
                            {
                                output = split[1] + ":" + split[2] + " Client not exists";
                            }

                        }
                        return ServiceResult.Success;
                    }


                    // 'read channel protocol device address length' does one synchronous read on a
                    // named OPCNet channel and formats the returned bytes as a text table. The
                    // arguments are checked in order, and the first bad one ends the command with
                    // a message and Success.
                    if (c == "read" && split.Length == 6)
                    {
                        try
                        {
                            Protocols wProt;
                            // Protocol names match case-insensitively, and several spellings map
                            // to one protocol: 'modbustcp' and 'MODBUS_TCP' both select
                            // MODBUS_TCP. Any other name reports 'Bad Protocol'.
                            if (split[2].ToUpper() == "MODBUS_RTU" || split[2].ToUpper() == "MODBUSRTU")
                                wProt = Protocols.MODBUS_RTU;
                            else if (split[2].ToUpper() == "MODBUS_TCP" || split[2].ToUpper() == "MODBUSTCP")
                                wProt = Protocols.MODBUS_TCP;
                            else if (split[2].ToUpper() == "SELRIVO" || split[2].ToUpper() == "SELRIVO_SERIAL" || split[2].ToUpper() == "EZ80")
                                wProt = Protocols.SELRIVO;
                            else if (split[2].ToUpper() == "SELRIVO_OVERIP" || split[2].ToUpper() == "SELRIVOOVERIP")
                                wProt = Protocols.SELRIVO_OVERIP;
                            else
                            {
                                output = split[2] + " Bad Protocol";
                                return ServiceResult.Success;
                            }




                            // The device address takes three notations. A trailing H or h means
                            // hex ('1Fh' gives 31), a 0x or 0X prefix means hex ('0x10' gives 16),
                            // and anything else is decimal. Values outside 1..255 and unparsable
                            // text both give 'Bad device address'.
                            int devaddrs = 0x01;
                            try
                            {
                                if (split[3].EndsWith("H") || split[3].EndsWith("h"))
                                {
                                    devaddrs = Convert.ToInt32(split[3].Substring(0, split[3].Length - 1), 16);
                                }
                                else if (split[3].StartsWith("0x") || split[3].StartsWith("0X"))
                                {
                                    devaddrs = Convert.ToInt32(split[3].Substring(2, split[3].Length - 2), 16);
                                }
                                else
                                {
                                    devaddrs = Convert.ToInt32(split[3]);
                                }
                                if (devaddrs <= 0 || devaddrs > 255)
                                {
                                    output = split[3] + " Bad device address";
                                    return ServiceResult.Success;
                                }
                            }
                            catch
                            {
                                output = split[3] + " Bad device address";
                                return ServiceResult.Success;
                            }



                            // The length must parse as a decimal integer and lie in 1..2048,
                            // otherwise 'Bad data length'.
                            int OutLen = 1;
                            if (!int.TryParse(split[5], out OutLen) || OutLen <= 0 || OutLen > 2048)
                            {

                                output = "Bad data length";
                                return ServiceResult.Success;
                            }

                            // Modbus addresses are decimal only and must be in 1..465535. For the
                            // other protocols the address uses the same H-suffix, 0x-prefix or
                            // decimal rules as the device address, with no range check here.
                            int OutAddress = 1;
                            if (wProt == Protocols.MODBUS_RTU || wProt == Protocols.MODBUS_TCP)
                            {
                                if (!int.TryParse(split[4], out OutAddress) || OutAddress <= 0 || OutAddress > 465535)
                                {
                                    output = "Bad address";
                                    return ServiceResult.Success;
                                }
                            }
                            else
                            {
                                try
                                {
                                    if (split[4].EndsWith("H") || split[4].EndsWith("h"))
                                    {
                                        OutAddress = Convert.ToInt32(split[4].Substring(0, split[4].Length - 1), 16);
                                    }
                                    else if (split[4].StartsWith("0x") || split[4].StartsWith("0X"))
                                    {
                                        OutAddress = Convert.ToInt32(split[4].Substring(2, split[4].Length - 2), 16);
                                    }
                                    else
                                    {
                                        OutAddress = Convert.ToInt32(split[4]);
                                    }
                                }
                                catch
                                {
                                    output = split[4] + " Bad address";
                                    return ServiceResult.Success;
                                }
                            }

                            // The channel is checked first, so a missing channel gives a clear
                            // message rather than a read result.
                            if (Server.OPCNetServer.GetChannel(split[1]) == null)
                            {
                                output = split[1] + " channel not exists";
                                return ServiceResult.Success;
                            }

                            byte[] data;
                            // ReadSync fills data with the raw bytes. The table layout below
                            // depends on the protocol and, for Modbus, on the address.
                            OPCNetReadResult ret = Server.OPCNetServer.ReadSync(split[1], wProt, devaddrs, OutAddress, OutLen, out data);
                            if (ret == OPCNetReadResult.Good)
                            {
                                // devo sapere che tipo di dati sto leggendo
                                if (wProt == Protocols.MODBUS_RTU || wProt == Protocols.MODBUS_TCP)
                                {
                                    // Modbus addresses above 300000 are shown as 16-bit registers,
                                    // two bytes per row; lower addresses get one byte per point in
                                    // the else branch. The row number is address % 100000 plus the
                                    // row offset, so 400001 starts at R 1.
                                    if (OutAddress > 300000)
                                    {
                                        string registers = "==================================================================================\n";
                                        registers += "Reg\tAddr\t\tUShort\t\tShort\t\tHex\n";

                                        for (int i = 0; i < data.Length; i += 2)
                                        {
                                            // Each pair is read low byte first: bytes 34 12 give
                                            // unsigned 4660 (0x1234). BitConverter reads the same
                                            // pair as signed on a little-endian machine, so FF FF
                                            // shows 65535 unsigned and -1 signed.
                                            int iv = data[i + 1] * 256 + data[i];
                                            Int16 val = BitConverter.ToInt16(new byte[] { data[i], data[i + 1] }, 0);
                                            // (i + 1) >> 1 turns byte indexes 0, 2, 4 into row
                                            // offsets 0, 1, 2, so address 400001 yields rows 1, 2,
                                            // 3. The Addr column shows row - 1 in hex and decimal,
                                            // e.g. '(0x0000 0)' for R 1.
                                            int riga = OutAddress % 100000 + ((i + 1) >> 1);
                                            registers += "R " + riga.ToString() + "\t" + string.Format("(0x{0:X4} {0})", (riga - 1)) + "\t" + iv.ToString() + "\t\t" + val.ToString() + "\t\t" + string.Format("0x{0:X4}", iv) + "\n";
                                        }
                                        registers += "==================================================================================";
                                        // The reply starts with address, length and the hyphenated
                                        // hex dump from BitConverter.ToString (bytes 34 12 give
                                        // '34-12'), then the table.
                                        output = split[4] + " " + split[5] + ":" + BitConverter.ToString(data) + "\n" + registers;

                                    }
                                    else
                                    {
                                        string registers = "==================================================================================\n";
                                        registers += "Reg\tAddr\t\tState\t\tON/OFF\n";

                                        // Bit-type Modbus data: one byte per point, and any
                                        // non-zero byte is shown as ON. Address 100005 gives rows
                                        // R 5, R 6, ... with Addr 0x0004, 0x0005.
                                        for (int i = 0; i < data.Length; i++)
                                        {
                                            int iv = data[i];
                                            int riga = OutAddress % 100000 + i;
                                            registers += "R " + riga.ToString() + "\t" + string.Format("(0x{0:X4})", (riga - 1)) + "\t" + iv.ToString() + "\t\t" + (iv != 0 ? "ON" : "OFF") + "\n";
                                        }
                                        registers += "==================================================================================";
                                        output = split[4] + " " + split[5] + ":" + BitConverter.ToString(data) + "\n" + registers;
                                    }
                                }
                                else
                                {
                                    // Non-Modbus protocols are shown as byte memory. The row is
                                    // the address plus the byte index with no modulo, and Addr
                                    // shows it as six hex digits and decimal: address 0x100 gives
                                    // '(0x000100 256)'.
                                    string memory = "==================================================================================\n";
                                    memory += "Mem\tAddr\t\tByte\t\tHex\n";

                                    for (int i = 0; i < data.Length; i++)
                                    {
                                        int iv = (data[i]);
                                        int riga = OutAddress + i;
                                        memory += "M " + riga.ToString() + "\t" + string.Format("(0x{0:X6} {0})", riga) + "\t" + iv.ToString() + "\t\t" + string.Format("0x{0:X2}", iv) + "\n";
                                    }
                                    memory += "==================================================================================";
                                    output = split[4] + " " + split[5] + ":" + BitConverter.ToString(data) + "\n" + memory;

                                }
                            }
                            else
                            {
                                // A failed read is reported as text after 'address length:',
                                // telling Timeout, CRC error and bad channel apart from any other
                                // result.
                                if (ret == OPCNetReadResult.Timeout)
                                {
                                    output = split[4] + " " + split[5] + ":Timeout";
                                }
                                else if (ret == OPCNetReadResult.Crc)
                                {
                                    output = split[4] + " " + split[5] + ":CRC Error";
                                }
                                else if (ret == OPCNetReadResult.BadChannel)
                                {
                                    output = split[4] + " " + split[5] + ":Bad Channel";
                                }
                                else
                                {
                                    output = split[4] + " " + split[5] + ":Error";
                                }
                            }

                        }
                        catch
                        {

                        }
                        // Exceptions inside the read branch are caught just above, so it still
                        // reports Success. Output then holds whatever was set before the
                        // exception, possibly the empty string.
                        return ServiceResult.Success;
                    }



                    // 'chlist' with no arguments joins each channel status string from the OPCNet
                    // server with HTML line breaks, or reports 'No Channels'.
                    if (c == "chlist" && split.Length == 1)
                    {
                        List<string> chs = Server.OPCNetServer.GetChannelsStatus();

                        if (chs.Count > 0)
                        {
                            foreach (string s in chs)
                            {
                                output = output + s + "<br/>";
                            }
                        }
                        else
                        {
                            output = "No Channels";
                        }

                        return ServiceResult.Success;
                    }
                    // Reached by an unknown word, or by a known word with the wrong number of
                    // arguments.
                    output = "Unknown server command";

                    return ServiceResult.Success;
                }


                catch
                {
                    return ServiceResult.Failed;
                }
            }

            // Returned when there is no session, no logged-in user, or a user who is not Admin.
            return ServiceResult.UnhautorizedUser;
        }


        /// <summary>
        /// Lists the users the caller may manage. The caller needs a license entry, category
        /// GlobalView or higher, and both CanCreateUsers and CanChangeCredential. Only users of a
        /// strictly lower category are returned. Passwords are not put into these descriptors, and
        /// ResetPassword is always false.
        /// </summary>
        public ServiceResult LoadUsersConfiguration(out List<UserDescriptor> users, string plantname)
        {
            users = new List<UserDescriptor>();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            // The license is looked up by the user's license name, or by the empty name when
            // nobody is logged in; a null result denies access in the test below.
            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");

            if (m_session.User != null && lic != null && m_session.User.Category >= Scada.Server.Security.User.SecurityCategories.GlobalView && m_session.User.CanCreateUsers && m_session.User.CanChangeCredential)
            {

                // Server.Syncro guards the shared access policy. The same lock is taken by
                // SaveUsersConfiguration, LoadUsersConfiguration2, ModifyTrend and the scheduler
                // and file methods.
                lock (Server.Syncro)
                {
                    foreach (User u in Server.AccessPolicy.Users)
                    {
                        if (m_session.User.Category > u.Category)
                        {
                            // An empty plantname lists users of every plant. Otherwise a user is
                            // included when its plants name that plant or hold the wildcard '*'.
                            // Because && binds tighter than ||, a '*' user is included for any
                            // plantname.
                            if (plantname == "" || (plantname != "" && u.Plants.Contains(plantname) || u.Plants.Contains("*")))
                            {
                                UserDescriptor ud = new UserDescriptor();

                                ud.Name = u.Name;
                                ud.UserName = u.UserName;


                                ud.Level = u.Category;
                                ud.ID = u.ID;
                                ud.ClientTimeout = u.ClientTimeout;
                                ud.ResetPassword = false;


                                // ToArray gives the descriptor its own array, not the user's list.
                                ud.Plants = u.Plants.ToArray();

                                users.Add(ud);
                            }
                        }
                    }
                }

                return ServiceResult.Success;
            }


            return ServiceResult.UnhautorizedUser;
        }

        /// <summary>
        /// Same listing as LoadUsersConfiguration, with the extended descriptor (phone, email,
        /// expiry and permission flags). The gate is looser: any category above Guest with
        /// CanCreateUsers will do, and CanChangeCredential is not needed. It also restarts the
        /// session timeout.
        /// </summary>
        public ServiceResult LoadUsersConfiguration2(out List<UserDescriptor2> users, string plantname)
        {
            users = new List<UserDescriptor2>();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");

            if (m_session.User != null && lic != null && m_session.User.Category > User.SecurityCategories.Guest && m_session.User.CanCreateUsers)
            {

                lock (Server.Syncro)
                {
                    m_session.ResetTimeout();
                    foreach (User u in Server.AccessPolicy.Users)
                    {
                        if (m_session.User.Category > u.Category)
                        {
                            if (plantname == "" || (plantname != "" && u.Plants.Contains(plantname) || u.Plants.Contains("*")))
                            {
                                UserDescriptor2 ud = new UserDescriptor2();

                                ud.Name = u.Name;
                                ud.UserName = u.UserName;


                                ud.Level = u.Category;
                                ud.ID = u.ID;
                                ud.ClientTimeout = u.ClientTimeout;
                                ud.ResetPassword = false;
                                ud.PhoneNumber = u.PhoneNumber;
                                ud.Email = u.Email;
                                ud.ExpiredDays = u.ExpiredDays;
                                ud.CanCreateUsers = u.CanCreateUsers;
                                ud.CanChangeCredential = u.CanChangeCredential;
                                ud.CanExpired = u.CanExpired;
                                ud.Plants = u.Plants.ToArray();

                                users.Add(ud);
                            }
                        }
                    }
                }

                return ServiceResult.Success;
            }


            return ServiceResult.UnhautorizedUser;
        }

        /// <summary>
        /// Applies a batch of user edits in two phases under Server.Syncro. First every descriptor
        /// is checked and given a result. Then, only if all results are Success, deletions, updates
        /// and additions are applied and the access policy is saved. One rejected entry makes the
        /// whole batch return Failed with the policy unchanged. results has one entry per input, in
        /// the same order.
        /// </summary>
        public ServiceResult SaveUsersConfiguration(List<UserDescriptor> users, out AddUserResult[] results)
        {
            bool ret = false;
            // Every result starts as Failed, so an early return leaves an all-Failed array for the
            // caller.
            results = new AddUserResult[users.Count];

            for (int i = 0; i < results.Length; i++)
            {
                results[i] = AddUserResult.Failed;
            }


            if (m_session == null)
            {
                return ServiceResult.Failed;
            }
            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");
            // This gate checks only CanCreateUsers and a license; category limits are checked per
            // entry below.
            if (m_session.User != null && lic != null && m_session.User.CanCreateUsers)
            {
                lock (Server.Syncro)
                {
                    // IsMatch succeeds when the upper-cased name contains at least one run of
                    // letters A-Z, digits or the characters ._%+- anywhere in it. It is used
                    // together with a minimum length of four characters.
                    Regex regex = new Regex(@"\b[A-Z0-9._%+-]+\b");

                    // Inside the lock every result is reset to Success; the checks below can only
                    // downgrade it.
                    for (int idx = 0; idx < results.Length; idx++)
                    {
                        results[idx] = AddUserResult.Success;
                    }

                    //verifica username corretto ed unico
                    int n = 0;
                    // n advances with users, so results[n] always belongs to the same descriptor.
                    // Later checks overwrite earlier ones: a duplicate name replaces BadUserName,
                    // and the permission loop after the cancel block overrides both.
                    foreach (UserDescriptor u in users)
                    {
                        if (!u.CancelRequest)
                        {
                            if (u.UserName.Length < 4 || !regex.IsMatch(u.UserName.ToUpper()))
                            {
                                results[n] = AddUserResult.BadUserName;
                            }

                            // A non-Admin may only assign a level strictly below its own.
                            if (m_session.User.Category <= u.Level && m_session.User.Category != User.SecurityCategories.Admin)
                            {
                                results[n] = AddUserResult.Failed;
                            }

                            // Names are compared case-insensitively. A name clashes with a stored
                            // user of ID 0 that has it, or with a stored user of another non-zero
                            // ID. So keeping an existing user's own name is allowed, while a new
                            // entry (ID 0) clashes with every stored user of that name.
                            foreach (User us in Server.AccessPolicy.Users)
                            {
                                if (us.ID == 0 && us.UserName.ToUpper() == u.UserName.ToUpper())
                                {
                                    results[n] = AddUserResult.Duplicated;
                                }

                                if (us.ID != 0 && us.ID != u.ID && us.UserName.ToUpper() == u.UserName.ToUpper())
                                {
                                    results[n] = AddUserResult.Duplicated;
                                }
                            }

                        }
                        // This runs even for cancel requests: a non-Admin cannot edit or delete an
                        // existing user whose stored category is at or above its own.
                        foreach (User us in Server.AccessPolicy.Users)
                        {
                            if (u.ID != 0 && us.ID == u.ID && m_session.User.Category <= us.Category && m_session.User.Category != User.SecurityCategories.Admin)
                            {
                                results[n] = AddUserResult.Failed;
                            }
                        }
                        n++;
                    }

                    ret = true;
                    // ret stays true only if no entry was downgraded from Success.
                    for (int z = 0; z < results.Length; z++)
                    {
                        if (results[z] != AddUserResult.Success)
                        {
                            ret = false;
                        }
                    }

                    if (ret)
                    {
                        // Apply phase, in input order. CancelRequest entries remove the stored
                        // user with the same ID. Other entries update the stored user whose ID
                        // matches, and entries with ID 0 create a new user.
                        foreach (UserDescriptor u in users)
                        {
                            if (u.CancelRequest)
                            {
                                User usrtodelete = null;

                                foreach (User us in Server.AccessPolicy.Users)
                                {
                                    if (us.ID == u.ID)
                                    {
                                        usrtodelete = us;
                                    }
                                }
                                if (usrtodelete != null)
                                {
                                    Server.AccessPolicy.Users.Remove(usrtodelete);
                                }

                            }
                            else
                            {
                                foreach (User us in Server.AccessPolicy.Users)
                                {
                                    if (u.ID == us.ID)
                                    {
                                        us.Name = u.Name;

                                        // Without ResetPassword the stored password stays; name,
                                        // username and level are always overwritten from the
                                        // descriptor.
                                        if (u.ResetPassword)
                                        {
                                            us.ForceExpired = true;
                                            us.Password = u.Password;
                                        }
                                        us.UserName = u.UserName;

                                        us.Category = u.Level;

                                    }
                                }

                                // A new user inherits the creator's ExpiredDays. Its license comes
                                // from the open plant when there is one, otherwise from the
                                // creator.
                                if (u.ID == 0)
                                {
                                    User user = new User();

                                    user.Name = u.Name;
                                    user.UserName = u.UserName;
                                    user.Password = u.Password;
                                    user.ExpiredDays = m_session.User.ExpiredDays;
                                    user.Category = u.Level;
                                    if (m_session.Plant != null)
                                    {
                                        user.LicenseName = m_session.Plant.LicenseName;
                                    }
                                    else
                                    {
                                        user.LicenseName = m_session.User.LicenseName;
                                    }

                                    // The new ID is the smallest positive integer not yet in use:
                                    // with stored IDs 1, 2 and 4 the new user gets 3.
                                    for (int id = 1; id < int.MaxValue; id++)
                                    {
                                        bool found = false;
                                        foreach (User us in Server.AccessPolicy.Users)
                                        {
                                            if (us.ID == id)
                                            {
                                                found = true;
                                                break;
                                            }
                                        }

                                        if (!found)
                                        {
                                            user.ID = id;
                                            break;
                                        }
                                    }

                                    // New users can always change credentials and can expire; they
                                    // may create users only at GlobalView or above.
                                    user.CanChangeCredential = true;
                                    if (user.Category >= User.SecurityCategories.GlobalView)
                                    {
                                        user.CanCreateUsers = true;
                                    }
                                    else
                                    {
                                        user.CanCreateUsers = false;
                                    }

                                    user.CanExpired = true;

                                    // The plant list is the open plant's application name alone,
                                    // or a copy of the creator's plants when no plant is open.
                                    user.Plants.Clear();
                                    if (m_session.Plant != null)
                                    {
                                        user.Plants.Add(m_session.Plant.ApplicationName);
                                    }
                                    else
                                    {
                                        foreach (string p in m_session.User.Plants)
                                        {
                                            user.Plants.Add(p);
                                        }
                                    }

                                    user.ForceExpired = true;
                                    Server.AccessPolicy.Users.Add(user);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Some entry failed its check: nothing was changed, and results tells the
                        // caller which entries were rejected and why.
                        return ServiceResult.Failed;
                    }


                }
                ret = true;
            }
            else
            {
                return ServiceResult.UnhautorizedUser;
            }


            // Saving runs after the lock is released. If it throws, every result is set to Failed
            // and the method returns Failed.
            if (ret)
            {
                try
                {
                    Server.SaveAccessPolicy(Server.AccessPolicy);
                    return ServiceResult.Success;
                }
                catch
                {
                    for (int i = 0; i < results.Length; i++)
                    {
                        results[i] = AddUserResult.Failed;
                    }
                }
            }

            return ServiceResult.Failed;

        }

        /// <summary>
        /// Binds this instance to a new Session registered with Server; a second call on the same
        /// instance fails. The stored timeout is four times the request, so a request of 30 is
        /// stored as 120 in whatever unit Session uses.
        /// </summary>
        public ServiceResult CreateSession(string sessionName, string clientDescription, int requestedSessionTimeout)
        {


            if (m_session != null)
            {
                return ServiceResult.Failed;
            }

            // The session records the channel and the endpoint address of the current WCF
            // operation.
            m_session = new Session(sessionName, clientDescription, requestedSessionTimeout * 4, OperationContext.Current.Channel, OperationContext.Current.EndpointDispatcher.EndpointAddress.ToString());

            Server.AddSession(m_session);

            // The duplex callback channel is captured here, except for one client description
            // (compared in upper case). For that client m_client stays null.
            if (m_client == null && clientDescription.ToUpper() != "WINDOWS PHONE CLIENT")
            {
                m_client = OperationContext.Current.GetCallbackChannel<IScadaServicesCallbacks>();
            }

            // Sessions opened under the agent session name are not logged as client sessions.
            if (m_session.SessionName != "SelriVo Agent")
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_OPENCLIENTSESSION, clientDescription), Scada.Server.Logs.Logs.EventCategories.Client, "", "", m_session.GetUser());
            }

            return ServiceResult.Success;
        }

        /// <summary>
        /// Like CreateSession, but with no channel, endpoint or callback channel, and the opening
        /// is always logged.
        /// </summary>
        public ServiceResult CreateLocalSession(string sessionName, string clientDescription, int requestedSessionTimeout)
        {


            if (m_session != null)
            {
                return ServiceResult.Failed;
            }

            m_session = new Session(sessionName, clientDescription, requestedSessionTimeout * 4, null, null);

            Server.AddSession(m_session);


            Server.Logs.AddEvent(string.Format(Resources.EVENT_OPENCLIENTSESSION, clientDescription), Scada.Server.Logs.Logs.EventCategories.Client, "", "", m_session.GetUser());


            return ServiceResult.Success;
        }


        /// <summary>
        /// Keep-alive: restarts the session timeout, and fails only when no session exists.
        /// </summary>
        public ServiceResult RefreshSession()
        {

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            m_session.ResetTimeout();

            return ServiceResult.Success;
        }

        /// <summary>
        /// Returns the server's local time and needs no session.
        /// </summary>
        public ServiceResult GetServerClock(out DateTime serverdatetime)
        {
            serverdatetime = DateTime.Now;
            return ServiceResult.Success;
        }

        /// <summary>
        /// Keep-alive that also reports whether the open plant is in maintenance, as set by
        /// SetMaintenance; false when no plant is open.
        /// </summary>
        public ServiceResult RefreshSessionWithStates(out bool maintenance)
        {
            maintenance = false;

            if (m_session != null && m_session.Plant != null)
            {
                maintenance = m_session.Plant.Maintenance;
            }

            return this.RefreshSession();
        }




        /// <summary>
        /// Authenticates through Server.CheckAuthentication. On success it attaches the user to the
        /// session and fills a descriptor that includes the stored password and the expiry state.
        /// The plant name is passed to the check only when a user is already logged in and a plant
        /// is open; otherwise the empty name is used. The license is returned only when the
        /// session's user actually changes, so logging in again as the same user succeeds with
        /// license null.
        /// </summary>
        public ServiceResult Login(string username, string password, Scada.Server.Security.User.SecurityCategories requestedlevel, out Scada.Server.NameSpace.UserDescriptor user, out Scada.Server.NameSpace.LicenseDescriptor license)
        {
            user = null;
            license = null;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            user = new UserDescriptor();

            User UT = null;
            if (m_session.User != null && m_session.Plant != null)
            {
                UT = Server.CheckAuthentication(username, password, requestedlevel, m_session.Plant.ApplicationName);
            }
            else
            {
                UT = Server.CheckAuthentication(username, password, requestedlevel, "");
            }

            if (UT != null)
            {
                //controllo validità licenza
                if (Server.LicenseList.GetLicense(UT.LicenseName).LicenseEndDate < DateTime.Now)
                {
                    // An expired license for the user's license name stops the login before the
                    // session is touched.
                    return ServiceResult.LicenseLimit;
                }

                // Logging in as a different user first logs out the previous one. That also
                // removes the session from Server.Sessions and clears its user, which makes the
                // next condition true.
                if (m_session.User != null && m_session.User.UserName != UT.UserName)
                {
                    Logout();
                }

                if ((m_session.User != null && m_session.User.UserName != UT.UserName) || m_session.User == null)
                {
                    m_session.User = UT;

                    license = Server.LicenseList.GetLicense(UT.LicenseName);

                    Server.Logs.AddEvent(Resources.EVENT_LOGIN, Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser(), "", m_session.ClientDescription);

                }
                user.Name = UT.Name;
                user.UserName = UT.UserName;
                user.Password = UT.Password;
                user.CanChangeCredential = UT.CanChangeCredential;
                user.CredentialsStartDate = UT.CredentialsStartDate;
                user.ExpiredDays = UT.ExpiredDays;
                user.ForceExpired = UT.ForceExpired;
                user.CanExpired = UT.CanExpired;
                user.ClientTimeout = UT.ClientTimeout;
                user.Plants = UT.Plants.ToArray();
                if (UT.CanExpired)
                {
                    // Credentials count as expired when start date plus ExpiredDays lies in the
                    // past: started 100 days ago with ExpiredDays 90 gives Expired true. Users
                    // with CanExpired false never report expiry.
                    if (UT.CredentialsStartDate.Add(TimeSpan.FromDays(UT.ExpiredDays)) < DateTime.Now)
                    {
                        user.Expired = true;
                    }
                    else
                    {
                        user.Expired = false;
                    }
                }
                else
                {
                    user.Expired = false;
                }
                user.Level = UT.Category;

                return ServiceResult.Success;
            }

            // A failed authentication is logged with the attempted username and the session name,
            // and returns UnknownUser.
            Server.Logs.AddEvent(string.Format(Resources.EVENT_LOGINFAILED, username), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser(), "", m_session.SessionName);

            return ServiceResult.UnknownUser;
        }

        /// <summary>
        /// Lets the logged-in user replace its own username and password after re-entering the
        /// current ones; both are compared case-insensitively. New values need at least 4
        /// characters for the username and 6 for the password, and must pass the same regex as
        /// SaveUsersConfiguration. Server.ChangeUser returning false is reported as Duplicated.
        /// Every outcome is logged.
        /// </summary>
        public ServiceResult ChangeCredential(string username, string password, string newusername, string newpassword)
        {
            ServiceResult retresult;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }


            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");

            if (m_session.User != null && lic != null && m_session.User.CanChangeCredential)
            {
                if (m_session.User.UserName.ToUpper() == username.ToUpper() && m_session.User.Password.ToUpper() == password.ToUpper())
                {
                    // Submitting the current username and password as the new ones counts as
                    // success, with nothing changed or saved.
                    if (username.ToUpper() == newusername.ToUpper() && password.ToUpper() == newpassword.ToUpper())
                    {
                        retresult = ServiceResult.Success;
                    }
                    else
                    {

                        Regex regex = new Regex(@"\b[A-Z0-9._%+-]+\b");

                        // The whole set of format rules gives BadFormat; the caller is not told
                        // which rule failed.
                        if (newusername.Length < 4 || newpassword.Length < 6 || !regex.IsMatch(newpassword.ToUpper()) || !regex.IsMatch(newusername.ToUpper()))
                        {
                            retresult = ServiceResult.BadFormat;
                        }
                        else
                        {

                            // The policy file is written only after the in-memory change succeeds.
                            if (!Server.ChangeUser(username, newusername, newpassword))
                            {
                                retresult = ServiceResult.Duplicated;
                            }
                            else
                            {
                                // A failed save gives Failed.
                                if (Server.SaveAccessPolicy(Server.AccessPolicy))
                                {
                                    retresult = ServiceResult.Success;
                                }
                                else
                                {
                                    retresult = ServiceResult.Failed;
                                }

                            }

                        }

                    }

                }
                else
                {
                    retresult = ServiceResult.UnknownUser;
                }

            }
            else
                retresult = ServiceResult.Failed;
            if (retresult == ServiceResult.Success)
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_CREDENTIALMODIFIED, m_session.User.Name), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }
            else
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_FAILEDMODIFYCREDENTIAL, m_session.User?.Name ?? username), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }

            return retresult;
        }

        /// <summary>
        /// Delegates to Server.DeleteUser for callers with CanCreateUsers and a license. A false
        /// return with OperationFailed set becomes UserDelete; otherwise the user was not found and
        /// UserNotExists is returned. Each outcome is logged with the target username.
        /// </summary>
        public ServiceResult DeleteUser(string username)
        {
            ServiceResult retresult;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }


            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");
            if (m_session.User != null && lic != null && m_session.User.CanCreateUsers)
            {
                bool OperationFailed;

                if (Server.DeleteUser(username, out OperationFailed))
                {
                    retresult = ServiceResult.Success;
                }
                else
                {
                    if (OperationFailed)
                    {
                        retresult = ServiceResult.UserDelete;
                    }
                    else
                    {
                        retresult = ServiceResult.UserNotExists;
                    }
                }
            }
            else
                retresult = ServiceResult.Failed;
            if (retresult == ServiceResult.Success)
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_DELETEUSER, username), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }
            else
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_DELETEUSERFAILED, username), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }


            return retresult;
        }

        /// <summary>
        /// Same pattern as DeleteUser, but gated by CanChangeCredential and calling
        /// Server.ResetUserPassword with the temporary password. An operational failure here also
        /// maps to UserDelete.
        /// </summary>
        public ServiceResult ResetUserPassword(string username, string tempPassword)
        {
            ServiceResult retresult;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");
            if (m_session.User != null && lic != null && m_session.User.CanChangeCredential)
            {
                bool OperationFailed;

                if (Server.ResetUserPassword(username, tempPassword, out OperationFailed))
                {
                    retresult = ServiceResult.Success;
                }
                else
                {
                    if (OperationFailed)
                    {
                        retresult = ServiceResult.UserDelete;
                    }
                    else
                    {
                        retresult = ServiceResult.UserNotExists;
                    }
                }
            }
            else
                retresult = ServiceResult.Failed;
            if (retresult == ServiceResult.Success)
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_RESETPASWORDUSER, username), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }
            else
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_RESETPASWORDUSERFAILED, username), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }

            return retresult;
        }

        /// <summary>
        /// Same pattern again, gated by CanCreateUsers. An operational failure maps to UserRemind,
        /// and events go to the System category rather than Login.
        /// </summary>
        public ServiceResult RemindAccountUser(string username)
        {
            ServiceResult retresult;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");
            if (m_session.User != null && lic != null && m_session.User.CanCreateUsers)
            {
                bool OperationFailed;

                if (Server.RemindAccountUser(username, out OperationFailed))
                {
                    retresult = ServiceResult.Success;
                }
                else
                {
                    if (OperationFailed)
                    {
                        retresult = ServiceResult.UserRemind;
                    }
                    else
                    {
                        retresult = ServiceResult.UserNotExists;
                    }
                }
            }
            else
                retresult = ServiceResult.Failed;
            if (retresult == ServiceResult.Success)
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_REMINDUSER, username), Scada.Server.Logs.Logs.EventCategories.System, "", "", m_session.GetUser());
            }
            else
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_REMINDUSERFAILED, username), Scada.Server.Logs.Logs.EventCategories.System, "", "", m_session.GetUser());
            }

            return retresult;
        }


        /// <summary>
        /// Requires CanCreateUsers and, for non-Admins, a target level strictly below the caller's.
        /// Server.UpdateUser does the work, and OperationFailed tells UserUpdate apart from
        /// UserNotExists.
        /// </summary>
        public ServiceResult UpdateUser(UserDescriptor2 user)
        {
            ServiceResult retresult;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");
            if (m_session.User != null && lic != null && m_session.User.CanCreateUsers)
            {
                m_session.ResetTimeout();
                // This rejection returns before the logging below, so it leaves no event.
                if (m_session.User.Category <= user.Level && m_session.User.Category != User.SecurityCategories.Admin)
                {
                    return ServiceResult.UnhautorizedUser;
                }


                bool OperationFailed;

                if (Server.UpdateUser(user, out OperationFailed))
                {
                    retresult = ServiceResult.Success;
                }
                else
                {
                    if (OperationFailed)
                    {
                        retresult = ServiceResult.UserUpdate;
                    }
                    else
                    {
                        retresult = ServiceResult.UserNotExists;
                    }
                }
            }
            else
                retresult = ServiceResult.Failed;
            if (retresult == ServiceResult.Success)
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_UPDATEUSER, user.UserName), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }
            else
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_UPDATEUSERFAILED, user.UserName), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }

            return retresult;
        }



        /// <summary>
        /// Same gate as UpdateUser. Server.CreateUser does the work, and every success or failure
        /// past the gate is logged.
        /// </summary>
        public ServiceResult CreateUser(UserDescriptor2 user)
        {
            ServiceResult retresult;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");
            if (m_session.User != null && lic != null && m_session.User.CanCreateUsers)
            {
                m_session.ResetTimeout();
                if (m_session.User.Category <= user.Level && m_session.User.Category != User.SecurityCategories.Admin)
                {
                    return ServiceResult.UnhautorizedUser;
                }


                // A descriptor without plants inherits a copy of the caller's plant list.
                if (user.Plants == null || user.Plants.Length == 0)
                {
                    user.Plants = m_session.User.Plants.ToArray() ;
                }
                bool OperationFailed;

                if (Server.CreateUser(user, out OperationFailed))
                {
                    retresult = ServiceResult.Success;
                }
                else
                {
                    if (OperationFailed)
                    {
                        // The two results are combined bitwise, so callers must test for flags
                        // rather than compare with one value; a plain UserUpdate means
                        // OperationFailed was false.
                        retresult = ServiceResult.UserUpdate | ServiceResult.Duplicated;
                    }
                    else
                    {
                        retresult = ServiceResult.UserUpdate;
                    }
                }
            }
            else
                retresult = ServiceResult.Failed;
            if (retresult == ServiceResult.Success)
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_CREATEUSER, user.UserName), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }
            else
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_CREATEUSERFAILED, user.UserName), Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser());
            }

            return retresult;
        }

        /// <summary>
        /// Removes the session from Server.Sessions, logs the logout and forgets the user. The
        /// Session object is kept, with its plant and groups. Always returns Success, even with no
        /// session.
        /// </summary>
        public ServiceResult Logout()
        {

            if (m_session != null && m_session.User != null)
            {
                Server.Sessions.Remove(m_session);

                Server.Logs.AddEvent(Resources.EVENT_LOGOUT, Scada.Server.Logs.Logs.EventCategories.Login, "", "", m_session.GetUser(), "", m_session.ClientDescription);

                m_session.User = null;
            }

            return ServiceResult.Success;
        }

        /// <summary>
        /// Logs out, closes the session, unregisters it from Server and clears m_session, so
        /// CreateSession can be called again on this instance. The result is Logout's, which is
        /// always Success.
        /// </summary>
        public ServiceResult CloseSession()
        {

            ServiceResult retresult = Logout();

            if (m_session != null)
            {
                m_session.Close();
                Server.RemoveSession(m_session);
                m_session = null;
            }


            return retresult;
        }


        /// <summary>
        /// Returns the plants the user may see, matched by exact application name or the '*'
        /// wildcard. For each one it loads thumbnail.png from Plants/&lt;application name&gt; under
        /// the startup path. The thumbnail is set on the descriptor taken from Server.PlantsList
        /// itself.
        /// </summary>
        public ServiceResult BrowsePlants(out List<PlantDescriptor> plantsList)
        {
            plantsList = null;
            List<string> pls = new List<string>();

            plantsList = new List<PlantDescriptor>();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }


            if (m_session.User != null)
            {
                foreach (PlantDescriptor pd in Server.PlantsList.Plants)
                {
                    if (m_session.User.Plants.Contains(pd.ApplicationName) || m_session.User.Plants.Contains("*"))
                    {



                        plantsList.Add(pd);

                        string xamlfilename;

                        xamlfilename = Server.StartupPath + "/Plants/" + pd.ApplicationName + "/thumbnail.png";

                        // A missing thumbnail sets Thumbnail back to null rather than keeping an
                        // older value.
                        if (File.Exists(xamlfilename))
                        {
                            pd.Thumbnail = File.ReadAllBytes(xamlfilename);
                        }
                        else
                        {
                            pd.Thumbnail = null;
                        }
                    }

                }

                m_session.ResetTimeout();

                return ServiceResult.Success;
            }

            return ServiceResult.UnhautorizedUser;

        }


        /// <summary>
        /// Opens a plant for this session. It first checks plant rights and the license client
        /// limit, then closes any plant already open. It returns the plant configuration and, when
        /// downloadXAP is set, the plant's XAP file bytes. A missing or unreadable XAP file gives
        /// Failed, even though the session already holds the new plant at that point.
        /// </summary>
        public ServiceResult OpenPlant(string plantName, bool downloadXAP, out Scada.Server.Configurations.PlantConfiguration plantconfiguration, out byte[] XAPFile)
        {
            XAPFile = null;
            plantconfiguration = null;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (plantName == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.User.Plants.Contains(plantName) || m_session.User.Plants.Contains("*"))
                {
                    //verifico le stazioni collegate

                    Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");


                    // Current sessions are compared with MaxClients using >, so with MaxClients 5
                    // the request is refused only once PlantSessions returns 6 or more.
                    if (Server.PlantSessions(plantName) > lic.MaxClients)
                    {
                        return ServiceResult.LicenseLimit;
                    }


                    // The previous plant must close successfully; otherwise its result is returned
                    // unchanged and the new plant is not opened.
                    ServiceResult cret = ClosePlant();
                    if (cret == ServiceResult.Success)
                    {
                        m_session.Plant = Server.OpenPlant(plantName);

                        // A null plant from Server.OpenPlant leaves the session with no plant,
                        // because the old one is already closed.
                        if (m_session.Plant == null)
                        {
                            return ServiceResult.Failed;
                        }

                        try
                        {
                            // A configuration that fails to load is replaced by an empty default,
                            // so the open never fails for that reason.
                            plantconfiguration = Scada.Server.Configurations.PlantConfiguration.Load(Files.PlantConfigurationFullFileName(plantName));
                        }
                        catch
                        {
                            plantconfiguration = new Scada.Server.Configurations.PlantConfiguration();
                        }

                        m_session.ResetTimeout();

                        if (downloadXAP)
                        {

                            try
                            {
                                FileInfo fi = new FileInfo(Scada.Server.Configurations.Files.XAPApplicationFullFileName(m_session.Plant.ApplicationName));

                                if (fi.Exists)
                                {
                                    // The whole file is read into memory; the MemoryStream only
                                    // wraps the array until ToArray copies it out.
                                    MemoryStream ms = new MemoryStream(File.ReadAllBytes(Scada.Server.Configurations.Files.XAPApplicationFullFileName(m_session.Plant.ApplicationName)));
                                    XAPFile = ms.ToArray();
                                    // Opening a plant is logged only on this XAP path; an open
                                    // without the XAP file writes no event.
                                    Server.Logs.AddEvent(string.Format(Resources.EVENT_OPENPLANT, m_session.Plant.GetName()), Scada.Server.Logs.Logs.EventCategories.Client, m_session.Plant.ApplicationName, m_session.Plant.Name, m_session.GetUser());

                                    m_session.ResetTimeout();
                                    return ServiceResult.Success;
                                }
                                else
                                {
                                    return ServiceResult.Failed;
                                }
                            }
                            catch
                            {
                                return ServiceResult.Failed;
                            }

                        }
                        else
                        {

                            return ServiceResult.Success;
                        }
                    }
                    else
                    {

                        return cret;
                    }

                }

                return ServiceResult.UnhautorizedUser;

            }

            return ServiceResult.UnhautorizedUser;

        }

        /// <summary>
        /// Succeeds when Server.ClosePlantSyncro accepts the current plant, in which case the close
        /// is logged and the plant cleared, or when no plant is open. Fails without a session, or
        /// when the server refuses the close; the plant then stays attached.
        /// </summary>
        public ServiceResult ClosePlant()
        {
            if (m_session != null && m_session.Plant != null && Server.ClosePlantSyncro(m_session.Plant.ApplicationName))
            {
                Server.Logs.AddEvent(string.Format(Resources.EVENT_CLOSEPLANT, m_session.Plant.Name), Scada.Server.Logs.Logs.EventCategories.Client, m_session.Plant.ApplicationName, m_session.Plant.Name, m_session.GetUser(), "", m_session.ClientDescription);

                m_session.Plant = null;
                return ServiceResult.Success;
            }
            else if (m_session != null && m_session.Plant == null)
            {
                return ServiceResult.Success;
            }

            return ServiceResult.Failed;
        }






        /// <summary>
        /// A positive seconds value suppresses alarm notifications of the open plant for that long
        /// and marks the plant as in maintenance; zero or a negative value ends it at once. Both
        /// changes go to the Windows event log and the server log. Without a plant the call
        /// succeeds and does nothing.
        /// </summary>
        public ServiceResult SetMaintenance(int seconds)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    lock (Server.m_AlarmThreadSyncro)
                    {


                        AlarmDispatcher ad = Server.AlarmsList[m_session.Plant.ApplicationName];

                        if (seconds > 0)
                        {
                            // EventLog
                            Program.WindowsLog.WriteEntry(string.Format("Alarms notification deactivated {0}.", Server.Name), System.Diagnostics.EventLogEntryType.Information);

                            // The event text gets whole minutes by integer division, so 90 seconds
                            // is logged as 1.
                            Server.Logs.AddEvent(string.Format(Resources.EVENT_ALARMNOTIFICATIONDISABLED, seconds / 60), Scada.Server.Logs.Logs.EventCategories.System, m_session.Plant.ApplicationName, m_session.Plant.Name, m_session.GetUser());

                            ad.IntervalDisableNotificationTemporary = TimeSpan.FromSeconds(seconds);

                            ad.StartDisableNotificationTemporary = DateTime.Now;
                            ad.DisableNotificationTemporary = true;

                            m_session.Plant.Maintenance = true;
                        }
                        else
                        {
                            // Re-enabling clears only the flag and the maintenance mark; the
                            // stored interval and start time are left as they were.
                            ad.DisableNotificationTemporary = false;
                            m_session.Plant.Maintenance = false;

                            Program.WindowsLog.WriteEntry(string.Format("Alarms notification reactivated {0} from user {1}.", Server.Name, m_session.GetUser().Name), System.Diagnostics.EventLogEntryType.Information);

                            Server.Logs.AddEvent(Resources.EVENT_ALARMNOTIFICATIONENABLED, Scada.Server.Logs.Logs.EventCategories.System, m_session.Plant.ApplicationName, m_session.Plant.Name, m_session.GetUser());

                        }

                        return ServiceResult.Success;

                    }
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }


        /// <summary>
        /// Snapshot of the open plant's alarms for display: notify-enabled alarms, not in error
        /// mode, whose read category the user reaches. Unlike most methods it calls
        /// ResetSytemTimeout, not ResetTimeout.
        /// </summary>
        public ServiceResult GetAlarms(out List<AlarmDescriptor> alarms)
        {
            alarms = new List<AlarmDescriptor>();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    m_session.ResetSytemTimeout();

                    lock (Server.m_AlarmThreadSyncro)
                    {
                        try
                        {


                            // An empty AlarmsList gives an empty result. Otherwise the plant's
                            // dispatcher is read by application name, and any exception yields
                            // Failed.
                            if (Server.AlarmsList.Count > 0)
                            {
                                foreach (Scada.Server.Alarms.Alarm a in Server.AlarmsList[m_session.Plant.ApplicationName].Alarms)
                                {


                                    // Alarms are filtered by read category here, while
                                    // LoadAlarmsConfiguration filters by notify category.
                                    if (a.EnableNotify && a.ReadSecurityCategory <= m_session.User.Category && !a.ErrorMode)
                                    {
                                        AlarmDescriptor ad = new AlarmDescriptor();

                                        ad.Acquired = a.Acquired;
                                        // Duration is sent as whole seconds in an int, capped at
                                        // 999,999,999 seconds.
                                        if (a.Duration.TotalSeconds > 999999999)
                                        {
                                            ad.Duration = 999999999;
                                        }
                                        else
                                        {
                                            ad.Duration = (int)(a.Duration.TotalSeconds);
                                        }

                                        // An active alarm is reported active only after it has
                                        // lasted longer than DurationFilter seconds: active for 5
                                        // s with filter 10 is sent as inactive, at 11 s as active.
                                        if (a.State)
                                        {
                                            if (a.Duration.TotalSeconds > a.DurationFilter)
                                            {
                                                ad.State = a.State;
                                            }
                                            else
                                            {
                                                ad.State = false;
                                            }
                                        }
                                        else
                                        {
                                            ad.State = false;
                                        }

                                        ad.Tag = a.Tag;
                                        ad.Resetable = a.Resetable;
                                        ad.Area = a.Area;

                                        ad.ServerHandle = a.Handle;
                                        ad.AcquiredTimestamp = a.AcquiredTimestamp;
                                        ad.Timestamp = a.StateTimestamp;
                                        ad.Description = a.Description;
                                        ad.DurationFilter = a.DurationFilter;
                                        ad.Resetting = a.Resetting;
                                        ad.DeviceTimestamp = a.DeviceTimestamp;
                                        ad.AckTextRequest = a.AckTextRequest;
                                        ad.RstTextRequest = a.RstTextRequest;
                                        alarms.Add(ad);
                                    }
                                }
                            }

                            return ServiceResult.Success;
                        }
                        catch
                        {
                            return ServiceResult.Failed;
                        }




                    }
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }

        /// <summary>
        /// Needs GlobalView or higher. Returns the open plant's alarms and recipients whose notify
        /// category the user reaches. Level in each alarm descriptor carries the alarm's read
        /// category. Without a plant both lists come back empty with Success.
        /// </summary>
        public ServiceResult LoadAlarmsConfiguration(out List<AlarmConfigDescriptor> alarms, out List<RecipientDescriptor> recipients)
        {


            alarms = new List<AlarmConfigDescriptor>();
            recipients = new List<RecipientDescriptor>();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.User.Category >= User.SecurityCategories.GlobalView)
            {
                if (m_session.Plant != null)
                {
                    lock (Server.m_AlarmThreadSyncro)
                    {


                        AlarmDispatcher ad = Server.AlarmsList[m_session.Plant.ApplicationName];

                        foreach (Scada.Server.Alarms.Alarm a in ad.Alarms)
                        {
                            // Only notify settings and identity travel to the client here; state
                            // and timing come from GetAlarms.
                            if (a.NotifySecurityCategory <= m_session.User.Category)
                            {
                                AlarmConfigDescriptor acd = new AlarmConfigDescriptor();


                                acd.EmailNotify = a.EmailNotify;
                                acd.SMSNotify = a.SMSNotify;
                                acd.EnableNotify = a.EnableNotify;

                                acd.RecipientsList = a.RecipientsList;

                                acd.Description = a.Description;
                                acd.ID = a.ID;
                                acd.Area = a.Area;
                                acd.Level = a.ReadSecurityCategory;

                                alarms.Add(acd);
                            }
                        }

                        foreach (Scada.Server.Alarms.Recipient r in ad.Recipients)
                        {
                            if (r.NotifySecurityCategory <= m_session.User.Category)
                            {
                                RecipientDescriptor rd = new RecipientDescriptor();


                                rd.Email = r.Email;

                                rd.Name = r.Name;
                                rd.TelephoneNumber = r.TelephoneNumber;
                                rd.ID = r.ID;

                                recipients.Add(rd);
                            }
                        }



                    }
                    return ServiceResult.Success;
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }


        /// <summary>
        /// Writes back alarm notification settings and synchronises the recipient list under the
        /// alarm lock, then saves the plant's alarm file. Needs GlobalView or higher and a license
        /// allowing at least recipients.Count recipients.
        /// </summary>
        public ServiceResult SaveAlarmsConfiguration(List<AlarmConfigDescriptor> alarms, List<RecipientDescriptor> recipients)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            Scada.Server.NameSpace.LicenseDescriptor lic = Server.LicenseList.GetLicense(m_session.User?.LicenseName ?? "");

            // The recipient limit is checked against the incoming list, new entries included.
            if (m_session.User != null && m_session.User.Category >= User.SecurityCategories.GlobalView && lic != null && lic.MaxRecipients >= recipients.Count)
            {

                if (m_session.Plant != null)
                {
                    lock (Server.m_AlarmThreadSyncro)
                    {
                        AlarmDispatcher ad = Server.AlarmsList[m_session.Plant.ApplicationName];


                        // Stored alarms are matched to descriptors by ID; an alarm with no
                        // descriptor keeps its settings, and descriptors with unknown IDs are
                        // ignored.
                        foreach (Scada.Server.Alarms.Alarm a in ad.Alarms)
                        {
                            AlarmConfigDescriptor finded = null;
                            foreach (AlarmConfigDescriptor acd in alarms)
                            {
                                if (acd.ID == a.ID)
                                {
                                    finded = acd;
                                    break;
                                }
                            }
                            if (finded != null)
                            {
                                a.SMSNotify = finded.SMSNotify;
                                a.EmailNotify = finded.EmailNotify;
                                a.EnableNotify = finded.EnableNotify;

                                a.RecipientsList = finded.RecipientsList;
                            }
                        }

                        // Stored recipients found in the input are updated, and those missing from
                        // it are deleted. The deletions are collected first and removed after the
                        // walk, so the list being walked does not change.
                        List<Scada.Server.Alarms.Recipient> delete = new List<Scada.Server.Alarms.Recipient>();
                        foreach (Scada.Server.Alarms.Recipient r in ad.Recipients)
                        {
                            RecipientDescriptor finded = null;
                            foreach (RecipientDescriptor rd in recipients)
                            {
                                if (rd.ID == r.ID)
                                {
                                    finded = rd;
                                    break;
                                }
                            }

                            if (finded != null)
                            {
                                r.Email = finded.Email;
                                r.TelephoneNumber = finded.TelephoneNumber;
                                r.Name = finded.Name;
                            }
                            else
                            {
                                delete.Add(r);
                            }
                        }

                        if (delete.Count > 0)
                        {
                            foreach (Scada.Server.Alarms.Recipient r in delete)
                            {
                                ad.Recipients.Remove(r);
                            }
                        }

                        // Input recipients with ID 0 are added as new ones.
                        foreach (RecipientDescriptor rd in recipients)
                        {
                            if (rd.ID == 0)
                            {
                                Scada.Server.Alarms.Recipient r = new Scada.Server.Alarms.Recipient();
                                r.Email = rd.Email;
                                r.TelephoneNumber = rd.TelephoneNumber;
                                r.Name = rd.Name;

                                ad.Recipients.Add(r);

                                // A new recipient gets the smallest positive ID not in use,
                                // searched after it is already in the list: with IDs 1 and 3
                                // present it becomes 2.
                                for (int n = 1; n < int.MaxValue; n++)
                                {
                                    bool found = false;
                                    foreach (Scada.Server.Alarms.Recipient r2 in ad.Recipients)
                                    {
                                        if (r2.ID == n)
                                        {
                                            found = true;
                                            break;
                                        }
                                    }

                                    if (!found)
                                    {
                                        r.ID = n;
                                        break;
                                    }
                                }

                            }
                        }


                        // A save error returns Failed, but the in-memory changes made above
                        // remain.
                        try
                        {
                            Server.SavePlantAlarms(ad.PlantName);
                            return ServiceResult.Success;
                        }
                        catch
                        {
                            return ServiceResult.Failed;
                        }
                    }
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }




        /// <summary>
        /// Acknowledges the listed alarms in the user's name. Alarms already acquired are skipped.
        /// The first unknown handle ends the call with Failed, and alarms earlier in the list stay
        /// acquired. A null list means there is nothing to do.
        /// </summary>
        public ServiceResult AcquireAlarms(List<AlarmDescriptor> alarms)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    m_session.ResetTimeout();

                    if (alarms == null)
                    {
                        return ServiceResult.Success;
                    }

                    lock (Server.m_AlarmThreadSyncro)
                    {


                        AlarmDispatcher ad = Server.AlarmsList[m_session.Plant.ApplicationName];

                        foreach (AlarmDescriptor ald in alarms)
                        {
                            // Handles are the ServerHandle values that GetAlarms sent to the
                            // client.
                            Scada.Server.Alarms.Alarm alarm = ad.GetItemsByHandle(ald.ServerHandle);

                            if (alarm == null)
                            {
                                return ServiceResult.Failed;
                            }

                            // Skipping acquired alarms keeps the first acknowledgement, and its
                            // user, in place.
                            if (alarm != null && alarm.Acquired)
                            {
                                continue;
                            }

                            alarm.Acquire(m_session.User.Name, m_session.Plant.ApplicationName, m_session.Plant.Name, "");
                        }

                        return ServiceResult.Success;
                    }
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }
        /// <summary>
        /// Same as AcquireAlarms, with one note per alarm; notes must be parallel to alarms.
        /// </summary>
        public ServiceResult AcquireAlarms2(List<AlarmDescriptor> alarms, List<string> notes)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    m_session.ResetTimeout();

                    if (alarms == null)
                    {
                        return ServiceResult.Success;
                    }

                    lock (Server.m_AlarmThreadSyncro)
                    {


                        AlarmDispatcher ad = Server.AlarmsList[m_session.Plant.ApplicationName];
                        // ind advances for skipped alarms too, so alarm k always uses notes[k].
                        int ind = 0;
                        foreach (AlarmDescriptor ald in alarms)
                        {
                            Scada.Server.Alarms.Alarm alarm = ad.GetItemsByHandle(ald.ServerHandle);

                            if (alarm == null)
                            {
                                return ServiceResult.Failed;
                            }

                            if (alarm != null && alarm.Acquired)
                            {
                                ind++;
                                continue;
                            }

                            alarm.Acquire(m_session.User.Name, m_session.Plant.ApplicationName, m_session.Plant.Name, notes[ind]);

                            ind++;
                        }

                        return ServiceResult.Success;
                    }
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }

        /// <summary>
        /// Asks for a reset of each listed alarm by writing to its OPCNet item, and reports in
        /// results whether each write succeeded. ForceRefresh is raised on the dispatcher before
        /// the loop. An unknown handle, or an alarm whose reset is still pending, ends the call
        /// with Failed; results for later alarms stay false.
        /// </summary>
        public ServiceResult ResetAlarms(List<AlarmDescriptor> alarms, out bool[] results)
        {

            results = new bool[alarms.Count];

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    m_session.ResetTimeout();

                    lock (Server.m_AlarmThreadSyncro)
                    {


                        AlarmDispatcher ad = Server.AlarmsList[m_session.Plant.ApplicationName];

                        // ForceRefresh is set even when the loop below returns Failed.
                        ad.ForceRefresh = true;

                        int ind = 0;
                        foreach (AlarmDescriptor ald in alarms)
                        {
                            Scada.Server.Alarms.Alarm alarm = ad.GetItemsByHandle(ald.ServerHandle);

                            if (alarm == null)
                            {
                                return ServiceResult.Failed;
                            }

                            // A reset already pending on one alarm stops the whole batch.
                            if (alarm.Resetting)
                            {
                                return ServiceResult.Failed;
                            }
                            else
                            {
                                // The resetting user is recorded even when the alarm turns out not
                                // to be resettable.
                                alarm.Resettingusername = m_session.User.Name;

                                string condition = alarm.Condition.ToUpper();

                                if (alarm != null && !alarm.ErrorMode && alarm.Resetable)
                                {
                                    // Only conditions SET or RESET (any case) can be reset: SET
                                    // writes 0x00 and RESET writes 0x01. Other conditions, error
                                    // mode or non-resettable alarms give false.
                                    if (condition == "SET" || condition == "RESET")
                                    {
                                        byte value = 0x00;
                                        if (condition == "SET")
                                        {
                                            value = 0x00;
                                        }
                                        else
                                        {
                                            value = 0x01;
                                        }

                                        if (alarm.OPCNetItem.WriteSync(value) == OPCNetWriteResult.Success)
                                        {
                                            results[ind] = true;

                                            // Resetting and its timestamp are set only after a
                                            // successful write, so a failed write can be tried
                                            // again at once.
                                            alarm.Resetting = true;
                                            alarm.ResettingDateTime = DateTime.Now;

                                            Server.Logs.AddAlarm(alarm, global::Scada.Server.Logs.Logs.AlarmOperations.ResettingAlarm, m_session.User.Name, m_session.Plant.ApplicationName, m_session.Plant.Name, "");

                                        }
                                        else
                                        {
                                            results[ind] = false;
                                        }
                                    }
                                    else
                                    {
                                        results[ind] = false;
                                    }
                                }
                                else
                                {
                                    results[ind] = false;
                                }
                            }
                            ind++;
                        }

                        return ServiceResult.Success;
                    }
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }


        /// <summary>
        /// ResetAlarms with a note per alarm for the log entry. ind and ind2 advance together, so
        /// notes[k] goes with alarms[k].
        /// </summary>
        public ServiceResult ResetAlarms2(List<AlarmDescriptor> alarms, List<string> notes, out bool[] results)
        {

            results = new bool[alarms.Count];

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    m_session.ResetTimeout();

                    lock (Server.m_AlarmThreadSyncro)
                    {


                        AlarmDispatcher ad = Server.AlarmsList[m_session.Plant.ApplicationName];

                        ad.ForceRefresh = true;

                        int ind = 0;
                        int ind2 = 0;
                        foreach (AlarmDescriptor ald in alarms)
                        {
                            Scada.Server.Alarms.Alarm alarm = ad.GetItemsByHandle(ald.ServerHandle);

                            if (alarm == null)
                            {
                                return ServiceResult.Failed;
                            }

                            if (alarm.Resetting)
                            {
                                return ServiceResult.Failed;
                            }
                            else
                            {
                                alarm.Resettingusername = m_session.User.Name;

                                string condition = alarm.Condition.ToUpper();

                                if (alarm != null && !alarm.ErrorMode && alarm.Resetable)
                                {
                                    if (condition == "SET" || condition == "RESET")
                                    {
                                        byte value = 0x00;
                                        if (condition == "SET")
                                        {
                                            value = 0x00;
                                        }
                                        else
                                        {
                                            value = 0x01;
                                        }

                                        if (alarm.OPCNetItem.WriteSync(value) == OPCNetWriteResult.Success)
                                        {
                                            results[ind] = true;

                                            alarm.Resetting = true;
                                            alarm.ResettingDateTime = DateTime.Now;

                                            Server.Logs.AddAlarm(alarm, global::Scada.Server.Logs.Logs.AlarmOperations.ResettingAlarm, m_session.User.Name, m_session.Plant.ApplicationName, m_session.Plant.Name, notes[ind2]);

                                        }
                                        else
                                        {
                                            results[ind] = false;
                                        }
                                    }
                                    else
                                    {
                                        results[ind] = false;
                                    }
                                }
                                else
                                {
                                    results[ind] = false;
                                }
                            }
                            ind++;
                            ind2++;
                        }

                        return ServiceResult.Success;
                    }
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }






        /// <summary>
        /// Returns the open plant's alarm log from Server.Logs.GetAlarms with a limit of 200.
        /// Without a plant it succeeds with alarms null.
        /// </summary>
        public ServiceResult GetAlarmsLog(out List<AlarmLogEntryDescriptor> alarms)
        {
            alarms = null;
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    m_session.ResetTimeout();



                    alarms = Server.Logs.GetAlarms(m_session.Plant.ApplicationName, 200);

                    return ServiceResult.Success;
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }


        /// <summary>
        /// Same as GetAlarmsLog, narrowed to one source.
        /// </summary>
        public ServiceResult GetAlarmLog(string source, out List<AlarmLogEntryDescriptor> alarms)
        {
            alarms = null;
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    m_session.ResetTimeout();



                    alarms = Server.Logs.GetAlarm(m_session.Plant.ApplicationName, source, 200);

                    return ServiceResult.Success;
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }



        /// <summary>
        /// Returns events for the open plant with a limit of 500, filtered by Server.Logs using the
        /// user's name and category.
        /// </summary>
        public ServiceResult GetEventsLog(bool allevents, out List<EventLogEntryDescriptor> events)
        {
            events = null;
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null)
            {
                if (m_session.Plant != null)
                {
                    m_session.ResetTimeout();
                    
                    // The all-events request counts only for Admin users, because it is ANDed with
                    // the Admin test.
                    events = Server.Logs.GetEvents(m_session.User.Name, Convert.ToByte(m_session.User.Category), m_session.Plant.ApplicationName, 500, (m_session.User.Category == User.SecurityCategories.Admin) & allevents);
                    return ServiceResult.Success;
                }
                else
                {
                    return ServiceResult.Success;
                }

            }

            return ServiceResult.UnhautorizedUser;
        }






        /// <summary>
        /// Creates an OPCNet group with one item per descriptor and wires its DataChanged event to
        /// OnDataChanged, which forwards changes over the callback channel. Returns the group's
        /// server handle, each item's server handle and whether each item was created. The item
        /// attributes array is allocated but not filled.
        /// </summary>
        public ServiceResult CreateGroup(string serverName, int clientHandle, int updateRate, bool active, ItemDescriptor[] items, out bool[] results, out int groupServerHandle, out int[] itemsServerHandles, out ItemAttributes[] itemsAttributes)
        {
            groupServerHandle = 0;
            results = null;
            itemsServerHandles = null;
            itemsAttributes = null;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            // An empty or missing item list is refused before the output arrays are allocated, so
            // they come back null.
            if (items == null || items.Length == 0)
            {
                return ServiceResult.Failed;
            }

            results = new bool[items.Length];

            itemsServerHandles = new int[items.Length];
            itemsAttributes = new ItemAttributes[items.Length];

            if (m_session.User != null && m_session.Plant != null)
            {
                m_session.ResetTimeout();


                if (items.Length == 0)
                {
                    return ServiceResult.Success;
                }

                for (int i = 0; i < results.Length; i++)
                {
                    results[i] = false;
                }

                // The group name joins this instance's id and the client handle: instance 3 with
                // client handle 7 gives 'Group_3_7'.
                OPCNetGroup group = Server.OPCNetServer.AddGroup("Group_" + mUniqueID.ToString() + "_" + clientHandle.ToString(), updateRate, clientHandle, out groupServerHandle);
                // The group stays inactive while items are added and the handler attached, and is
                // switched on once all is in place.
                group.Active = false;

                List<OPCNetItem> retitems = new List<OPCNetItem>();

                foreach (ItemDescriptor id in items)
                {
                    // Each item gets the client's path, client handle and requested type, and is
                    // made active only when the caller asked for active.
                    OPCNetItem item = new OPCNetItem(id.Path, id.ClientHandle);
                    item.RequestedDataType = id.RequestedDataType;
                    item.Active = active;
                    retitems.Add(item);
                }

                group.AddItems(retitems.ToArray());

                int count = 0;
                foreach (OPCNetItem item in retitems)
                {
                    itemsServerHandles[count] = item.ServerHandle;

                    // results[k] is true only when item k reports Created equal to None.
                    results[count] = (item.Created == OPCNetCreateResults.None);

                    count++;
                }

                // OnDataChanged runs for this group from now on, for as long as the group exists.
                group.DataChanged += new OPCNetGroup.DataChangedDelegate(OnDataChanged);
                group.Active = true;
                // The session keeps the group by server handle; RemoveGroup only removes groups
                // recorded here.
                m_session.Groups.Add(group.ServerHandle, group);

                return ServiceResult.Success;


            }

            return ServiceResult.Failed;
        }




        /// <summary>
        /// Asks an existing OPCNet group to refresh. Nothing is returned, and a missing session,
        /// user, plant or group is ignored.
        /// </summary>
        public void RefreshGroup(string serverName, int groupHandle, bool device)
        {
            if (m_session == null)
            {
                return;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                OPCNetGroup group = Server.OPCNetServer.GetGroupByHandle(groupHandle);

                if (group != null)
                {
                    group.Refresh();
                }
            }



        }


        /// <summary>
        /// Removes a group only if it exists on the OPCNet server and belongs to this session.
        /// </summary>
        public ServiceResult RemoveGroup(string serverName, int groupHandle)
        {

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {

                if (Server.OPCNetServer.GetGroupByHandle(groupHandle) != null)
                {
                    // A group created by another session is refused, even though it exists on the
                    // server.
                    if (m_session.Groups.ContainsKey(groupHandle))
                    {
                        m_session.Groups.Remove(groupHandle);
                    }
                    else
                    {
                        return ServiceResult.Failed;
                    }

                    // The session's record is already gone here, so a failed server removal
                    // returns Failed with the group no longer listed in the session.
                    if (!Server.OPCNetServer.RemoveGroup(groupHandle))
                    {
                        return ServiceResult.Failed;
                    }

                    return ServiceResult.Success;
                }

                return ServiceResult.Failed;
            }

            return ServiceResult.Failed;
        }

        /// <summary>
        /// Calls RemoveGroup for each index. serverNames and groupHandles are parallel arrays, and
        /// the loop length comes from serverNames.
        /// </summary>
        public ServiceResult RemoveGroups(string[] serverNames, int[] groupHandles, out bool[] results)
        {
            results = null;
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                results = new bool[serverNames.Length];
                for (int i = 0; i < serverNames.Length; i++)
                {
                    results[i] = RemoveGroup(serverNames[i], groupHandles[i]) == ServiceResult.Success;
                }

                return ServiceResult.Success;
            }

            return ServiceResult.Failed;
        }

        /// <summary>
        /// Sets the active state and update rate of each group handle. The four arrays are
        /// parallel; results is sized by groupHandles and every entry is set true.
        /// </summary>
        public ServiceResult SetGroups(string[] serverNames, int[] groupHandles, bool[] activestates, int[] updaterates, out bool[] results)
        {
            results = null;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                m_session.ResetTimeout();
                if (serverNames != null && groupHandles != null && activestates != null && updaterates != null)
                {
                    results = new bool[groupHandles.Length];

                    for (int index = 0; index < groupHandles.Length; index++)
                    {
                        OPCNetGroup group = Server.OPCNetServer.GetGroupByHandle(groupHandles[index]);

                        group.Active = activestates[index];
                        group.UpdateRate = updaterates[index];

                        results[index] = true;
                    }

                    return ServiceResult.Success;
                }
                else
                {
                    return ServiceResult.Failed;
                }
            }

            return ServiceResult.Failed;
        }


        /// <summary>
        /// Writes client values through an OPCNet group and logs each item with its old and new
        /// values as text from ConvertToString. WriteSync's per-item results are copied into
        /// results. Any exception is logged and returns Failed with results null.
        /// </summary>
        public ServiceResult Write(string serverName, int groupServerHandle, ItemDescriptor[] items, out OPCNetWriteResult[] results)
        {
            try
            {
                results = null;

                if (m_session == null)
                {
                    return ServiceResult.Failed;
                }

                if (m_session.User != null && m_session.Plant != null)
                {

                    int[] handles = new int[items.Length];
                    object[] values = new object[items.Length];

                    OPCNetWriteResult[] localresults = new OPCNetWriteResult[items.Length];
                    results = new OPCNetWriteResult[items.Length];

                    if (m_session.User != null && m_session.Plant != null)
                    {
                        m_session.ResetTimeout();

                        // Rights are checked again against the open plant, so a user whose plant
                        // list no longer names it gets UnhautorizedUser.
                        if (m_session.User.Plants.Contains(m_session.Plant.ApplicationName) || m_session.User.Plants.Contains("*"))
                        {


                            OPCNetGroup group = Server.OPCNetServer.GetGroupByHandle(groupServerHandle);

                            if (group != null)
                            {
                                for (int index = 0; index < items.Length; index++)
                                {
                                    handles[index] = items[index].ServerHandle;
                                    values[index] = items[index].Value;
                                }

                                // WriteSync fills localresults with one result per handle in the
                                // same order; results is a separate array of the same length.
                                group.WriteSync(handles, values, out localresults);

                                for (int index = 0; index < localresults.Length; index++)
                                {
                                    results[index] = localresults[index];



                                    // OldValue comes from the client; the server does not read the
                                    // current value before writing.
                                    string oldvalue = ConvertToString(items[index].OldValue);
                                    string name = items[index].Description;
                                    string address = items[index].Path;
                                    string newvalue = ConvertToString(values[index]);

                                    if (results[index] == OPCNetWriteResult.Success)
                                    {
                                        Server.Logs.AddEvent(string.Format(Resources.EVENT_WRITE, name, address), Scada.Server.Logs.Logs.EventCategories.Write, m_session.Plant.ApplicationName, m_session.Plant.Name, m_session.GetUser(), string.Format(Resources.EVENT_WRITENOTES, oldvalue, newvalue), m_session.ClientDescription);
                                    }
                                    else
                                    {
                                        Server.Logs.AddEvent(string.Format(Resources.EVENT_WRITEFAILED, name, address, results[index]), Scada.Server.Logs.Logs.EventCategories.Write, m_session.Plant.ApplicationName, m_session.Plant.Name, m_session.GetUser(), string.Format(Resources.EVENT_WRITENOTES, oldvalue, newvalue), m_session.ClientDescription);
                                    }



                                }

                                return ServiceResult.Success;
                            }
                            else
                            {
                                return ServiceResult.Failed;
                            }
                        }
                        return ServiceResult.UnhautorizedUser;
                    }

                    return ServiceResult.Failed;
                }

                return ServiceResult.Failed;
            }
            catch (Exception E)
            {
                Server.Logs.AddEvent(E.Message, Scada.Server.Logs.Logs.EventCategories.Write, m_session.Plant.ApplicationName, m_session.Plant.Name, m_session.GetUser(), "", m_session.ClientDescription);

                results = null;
                return ServiceResult.Failed;
            }
        }


        /// <summary>
        /// Describes the open plant's trends and the namespace items that can be trended. Each
        /// trend whose TrendID equals the plant's application name (ignoring case) gets a
        /// descriptor with statistics, one column descriptor per data column and one per reference
        /// line. Statistics come from GetStatsNotLocked, called while DBSyncro is held.
        /// clientRequestID is echoed back.
        /// </summary>
        public ServiceResult BrowseDataLogger(int clientRequestID, out List<OPCNetElementDescriptor> items, out List<TrendDescriptor> trends, out int oclientRequestID)
        {
            oclientRequestID = clientRequestID;

            trends = new List<TrendDescriptor>();

            items = new List<OPCNetElementDescriptor>();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                lock (Server.DataLogger.DBSyncro)
                {



                    // The namespace file is read from disk on every call.
                    OPCNetNamespace onamespace = OPCNetNamespace.Load(Scada.Server.Configurations.Files.NamespaceFullFileName(""));

                    foreach (Trend t in Server.DataLogger.Trends)
                    {
                        if (m_session.Plant.ApplicationName.ToLower() == t.TrendID.ToLower())
                        {
                            TrendDescriptor td = new TrendDescriptor();

                            td.Name = t.Name;

                            td.Description = t.Description;

                            int count;

                            DateTime mind;
                            DateTime maxd;



                            t.GetStatsNotLocked(out mind, out maxd, out count);
                            td.Points = count;
                            td.StartDate = mind;
                            td.EndDate = maxd;
                            // Tracks counts data columns and reference-line columns together: 4
                            // data columns and 1 reference line give 5.
                            td.Tracks = t.Columns.Count + t.TrendLineColumns.Count;

                            td.MaxShowTracks = t.MaxShowTracks;

                            td.CacheMode = (short)(t.CacheMode);

                            td.CacheSize = t.CacheSize;
                            td.SampleTime = t.SampleTime;

                            td.Modify = t.Modify;

                            // HistorianDB is true for a HistorianTrend, the kind that ModifyTrend
                            // refuses to change.
                            td.HistorianDB = t is HistorianTrend;

                            td.PermittedAggregation = t.PermittedAggregation;
                            td.QueryAggregationDefault = t.QueryAggregationDefault;
                            td.QueryTypeDefault = t.QueryTypeDefault;




                            int coln = 0;
                            foreach (TrendColumnBase c in t.Columns)
                            {
                                TrendColumnDescriptor tcd = new TrendColumnDescriptor();

                                tcd.DigitalMode = c.IsDigital;
                                tcd.ItemID = c.ItemID;
                                tcd.TriggerMode = c.IsTrigger;
                                tcd.EnergyDescription = c.EnergyDescription;
                                tcd.DBIsPowerColumn = false;
                                tcd.DBIsEnergyColumn = false;
                                // The default database column name is V plus the column index (V0,
                                // V1, ...); historian columns replace it with their configured
                                // value column.
                                tcd.DBColumnName = "V" + coln.ToString();

                                if (c is TrendDDCColumn)
                                {
                                    tcd.Description = (c as TrendDDCColumn).Description;
                                }
                                else if (c is TrendHistorianDBColumn)
                                {
                                    tcd.Description = (c as TrendHistorianDBColumn).Description;
                                    tcd.DBColumnName = (c as TrendHistorianDBColumn).DBValueColumn;
                                    tcd.DBIsPowerColumn = (c as TrendHistorianDBColumn).DBIsPowerColumn;
                                    tcd.DBIsEnergyColumn = (c as TrendHistorianDBColumn).DBIsEnergyColumn;

                                }
                                else
                                {
                                    if (c.UM != null)
                                    {
                                        // For ordinary columns, power and energy come from the
                                        // unit text, ignoring case. kw, l/s and mc/h mark power; a
                                        // unit containing kwh, or exactly mc or l, marks energy.
                                        tcd.DBIsPowerColumn = (c.UM.ToLower() == "kw" || c.UM.ToLower() == "l/s" || c.UM.ToLower() == "mc/h");
                                        tcd.DBIsEnergyColumn = (c.UM.ToLower().Contains("kwh") || c.UM.ToLower() == "mc" || c.UM.ToLower() == "l");
                                    }


                                    tcd.Description = c.Description;
                                }
                                tcd.ValueFilter = c.ValueFilter;
                                // Historian columns take unit and format from their own settings;
                                // other columns take only the unit.
                                if (c is TrendHistorianDBColumn)
                                {
                                    tcd.UM = (c as TrendHistorianDBColumn).UM;
                                    tcd.Format = (c as TrendHistorianDBColumn).Format;
                                }
                                else
                                {
                                    tcd.UM = c.UM;
                                }

                                // For analog columns with an item id, format and unit come from
                                // the matching analog element in the namespace and override the
                                // values set above; the first match, ignoring case, wins.
                                if (c.ItemID != null && c.ItemID != "" && !c.IsDigital)
                                {
                                    foreach (OPCNetElement e in onamespace.Items)
                                    {
                                        if (e is OPCNetAnalogElement && e.ItemID.Equals(c.ItemID, StringComparison.InvariantCultureIgnoreCase))
                                        {
                                            tcd.Format = (e as OPCNetAnalogElement).GetTrendFormat();
                                            tcd.UM = (e as OPCNetAnalogElement).UM;
                                            break;
                                        }
                                    }
                                }
                                tcd.EnergyUM = c.EnergyUM;

                                td.Columns.Add(tcd);
                                coln++;
                            }


                            foreach (TrendColumnRefLine c in t.TrendLineColumns)
                            {
                                TrendColumnDescriptor tcd = new TrendColumnDescriptor();

                                tcd.DigitalMode = c.IsDigital;
                                // Reference-line columns have no item and carry the fixed ItemID
                                // REFCOLUMN, with description and unit taken from their reference
                                // settings.
                                tcd.ItemID = "REFCOLUMN";
                                tcd.TriggerMode = c.IsTrigger;
                                tcd.Description = c.DescriptionRef;
                                tcd.ValueFilter = c.ValueFilter;
                                tcd.UM = c.UMRef;
                                tcd.Format = c.Format;
                                tcd.EnergyUM = c.EnergyUM;
                                tcd.EnergyDescription = c.EnergyDescription;


                                td.Columns.Add(tcd);
                            }


                            trends.Add(td);


                        }


                    }

                    // Trendable items are analog or digital elements with trending enabled and a
                    // non-empty description and id. The id must also contain one of the listed
                    // markers, or the element must use a Modbus protocol.
                    foreach (OPCNetElement e in onamespace.Items)
                    {
                        if (e is OPCNetAnalogElement || e is OPCNetDigitalElement)
                        {
                            if (e.TrendEnabled && e.Description != "" && e.ItemID != "")
                            {
                                if (e.ItemID.Contains("AI[AI") || e.ItemID.Contains("AO[AO")
                                   || e.ItemID.Contains("DI[DI") || e.ItemID.Contains("DO[DO")
                                   || e.ItemID.Contains("Events[EV") ||
                                   e.ItemID.Contains(".Globals") ||
                                   e.ItemID.Contains(".Locals") ||
                                   e.Protocol == Protocols.MODBUS_RTU || e.Protocol == Protocols.MODBUS_TCP)
                                {
                                    OPCNetElementDescriptor oed = new OPCNetElementDescriptor();

                                    oed.ItemID = e.ItemID;

                                    oed.IsDigital = (e is OPCNetDigitalElement);
                                    oed.Description = e.Description;

                                    items.Add(oed);
                                }
                            }
                        }
                    }

                    return ServiceResult.Success;
                }
            }

            return ServiceResult.Failed;
        }

        /// <summary>
        /// Starts a paged trend query. It purges this instance's query states older than five
        /// minutes and finds the named trend of the open plant. It then stores a new
        /// ServerTrendState holding the query and the trend's current statistics, and returns its
        /// ID as serverID for DownloadTrend2. records is computed only for plain queries, with no
        /// aggregation and no query type; otherwise it stays 0.
        /// </summary>
        public ServiceResult QueryTrend(int clientRequestID, string Name, QueryTrendDescriptor query, out int records, out int serverID, out int oClientRequestID)
        {
            serverID = -1;
            oClientRequestID = clientRequestID;
            records = 0;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                if (query == null)
                {
                    return ServiceResult.Failed;
                }

                lock (Server.DataLogger.DBSyncro)
                {
                    List<ServerTrendState> serverstodelete = new List<ServerTrendState>();
                    foreach (ServerTrendState ssdn in m_trendstates.Values)
                    {
                        // States age from QueryStart, so a download running for more than five
                        // minutes is dropped at the next QueryTrend even if it is still in use.
                        if (DateTime.Now.Subtract(ssdn.QueryStart).TotalMinutes > 5)
                        {
                            serverstodelete.Add(ssdn);
                        }
                    }
                    foreach (ServerTrendState ss in serverstodelete)
                    {
                        m_trendstates.Remove(ss.ID);
                    }

                    Trend trend = null;

                    foreach (Trend t in Server.DataLogger.Trends)
                    {
                        if (m_session.Plant.ApplicationName.ToLower() == t.TrendID.ToLower() && t.Name.ToLower() == Name.ToLower())
                        {
                            trend = t;
                            break;
                        }
                    }


                    if (trend != null)
                    {
                        int count;
                        DateTime mind;
                        DateTime maxd;



                        trend.GetStatsNotLocked(out mind, out maxd, out count);

                        ServerTrendState ssd;

                        ssd = new ServerTrendState();

                        m_trendstates.Add(ssd.ID, ssd);


                        ssd.Query = query;
                        ssd.StartDate = mind;
                        ssd.EndDate = maxd;
                        ssd.Trend = trend;
                        ssd.Points = count;

                        ssd.QueryStart = DateTime.Now;

                        // The ID handed out here is the dictionary key that DownloadTrend2 looks
                        // up.
                        serverID = ssd.ID;

                        // Only for plain queries does GetIntervalN report how many samples fall
                        // between the requested dates.
                        if (query.Aggregation == TrendAggregationType.None && query.QueryType == TrendQueryType.None)
                        {
                            records = ssd.Trend.GetIntervalN(query.StartDate, query.EndDate);
                        }

                        return ServiceResult.Success;
                    }
                }
                return ServiceResult.Failed;
            }

            return ServiceResult.Failed;
        }

        /// <summary>
        /// Returns fresh start date, end date and point count for the named trend of the open
        /// plant; all other descriptor fields keep their defaults.
        /// </summary>
        public ServiceResult UpdateInfoTrend(string Name, out TrendDescriptor updatedTrendDescriptor)
        {
            updatedTrendDescriptor = null;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                m_session.ResetTimeout();

                lock (Server.DataLogger.DBSyncro)
                {

                    Trend trend = null;

                    foreach (Trend t in Server.DataLogger.Trends)
                    {
                        if (m_session.Plant.ApplicationName.ToLower() == t.TrendID.ToLower() && t.Name.ToLower() == Name.ToLower())
                        {
                            trend = t;
                            break;
                        }
                    }


                    if (trend != null)
                    {
                        int count;
                        DateTime mind;
                        DateTime maxd;



                        trend.GetStatsNotLocked(out mind, out maxd, out count);

                        updatedTrendDescriptor = new TrendDescriptor();
                        updatedTrendDescriptor.StartDate = mind;
                        updatedTrendDescriptor.EndDate = maxd;
                        updatedTrendDescriptor.Points = count;

                        return ServiceResult.Success;
                    }
                    else
                    {
                        return ServiceResult.Failed;
                    }
                }
            }

            return ServiceResult.Failed;
        }

        /// <summary>
        /// Changes settings of a non-historian trend in both the live DataLogger trend and the
        /// plant's data-logger configuration file, then saves the file and lets the DataLogger swap
        /// in the trend. Zero or negative sampletime and cachesize, negative cachemode and a null
        /// or empty description mean 'leave unchanged'. Per-column changes apply only where
        /// changed[i] is true. Requires Operator or higher.
        /// </summary>
        public ServiceResult ModifyTrend(string trendName, int sampletime, string description, int cachesize, int cachemode, bool deletetrend, bool[] changed, string[] ItemIDs, double[] ValueFilters, bool[] isDigital, bool[] isTrigger)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null && m_session.User.Category >= User.SecurityCategories.Operator)
            {
                m_session.ResetTimeout();

                Trend trend = null;
                foreach (Trend t in Server.DataLogger.Trends)
                {
                    if (m_session.Plant.ApplicationName.ToLower() == t.TrendID.ToLower() && t.Name.ToLower() == trendName.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }



                lock (Server.Syncro)
                {
                    if (trend != null)
                    {
                        if (trend is HistorianTrend)
                        {
                            return ServiceResult.Failed;
                        }

                        // changed, ItemIDs, ValueFilters and isTrigger must each have exactly one
                        // entry per trend column, otherwise Failed.
                        if (trend.Columns.Count != changed.Length || trend.Columns.Count != ItemIDs.Length || trend.Columns.Count != ValueFilters.Length || trend.Columns.Count != isTrigger.Length)
                        {
                            return ServiceResult.Failed;
                        }


                        try
                        {
                            string datalogconfigfile = Files.DataLoggerConfigurationFullFileName(m_session.Plant.ApplicationName);
                            if ((new FileInfo(datalogconfigfile)).Exists)
                            {

                                // The configuration file is searched by trend name only, ignoring
                                // case. A missing file or trend returns Failed with nothing
                                // changed.
                                TrendsNamespace logTrendsNamespaces = TrendsNamespace.Load(datalogconfigfile);

                                Trend ltrend = null;
                                foreach (Trend t in logTrendsNamespaces.Trends)
                                {
                                    if (t.Name.ToLower() == trend.Name.ToLower())
                                    {
                                        ltrend = t;
                                        break;
                                    }
                                }
                                if (ltrend != null)
                                {
                                    if (description != null && description != "")
                                    {
                                        // Each chained assignment writes the same value to the
                                        // live trend and to the loaded copy.
                                        trend.Description = ltrend.Description = description;
                                    }
                                    if (sampletime > 0)
                                    {
                                        trend.SampleTime = ltrend.SampleTime = sampletime;
                                    }

                                    if (cachesize > 0)
                                    {
                                        trend.CacheSize = ltrend.CacheSize = cachesize;
                                    }


                                    if (cachemode >= 0)
                                    {
                                        // cachemode arrives as int and is narrowed to short before
                                        // the enum cast, the same short form that BrowseDataLogger
                                        // sends out.
                                        trend.CacheMode = ltrend.CacheMode = (CacheMode)(short)cachemode;
                                    }

                                    for (int i = 0; i < trend.Columns.Count; i++)
                                    {
                                        if (changed[i])
                                        {
                                            trend.Columns[i].ItemID = ltrend.Columns[i].ItemID = ItemIDs[i];
                                            trend.Columns[i].ValueFilter = ltrend.Columns[i].ValueFilter = ValueFilters[i];
                                            trend.Columns[i].IsTrigger = ltrend.Columns[i].IsTrigger = isTrigger[i];
                                            trend.Columns[i].IsDigital = ltrend.Columns[i].IsDigital = isDigital[i];
                                        }
                                    }


                                    // The file is saved before ReplaceTrend receives the live
                                    // trend and the loaded copy.
                                    TrendsNamespace.Save(datalogconfigfile, logTrendsNamespaces);

                                    Server.DataLogger.ReplaceTrend(m_session.Plant.ApplicationName, trend, ltrend);



                                    // After the swap, the changed columns take their descriptions
                                    // from the loaded copy.
                                    for (int i = 0; i < trend.Columns.Count; i++)
                                    {
                                        if (changed[i])
                                        {
                                            trend.Columns[i].Description = ltrend.Columns[i].Description;
                                        }
                                    }

                                    // With deletetrend set, the data is cleared through
                                    // DeleteTrend after the settings are saved, and its result is
                                    // returned.
                                    if (deletetrend)
                                    {
                                        return DeleteTrend(trendName);
                                    }
                                    else
                                    {
                                        return ServiceResult.Success;
                                    }
                                }
                                else
                                {
                                    return ServiceResult.Failed;
                                }

                            }

                            return ServiceResult.Failed;
                        }
                        catch
                        {
                            return ServiceResult.Failed;
                        }

                    }

                    return ServiceResult.Failed;
                }
            }

            return ServiceResult.UnhautorizedUser;
        }

        /// <summary>
        /// Clears the named trend of the open plant through Trend.Clear and logs the deletion on
        /// success. Needs Operator or higher. An unknown trend and a failed clear both give Failed.
        /// </summary>
        public ServiceResult DeleteTrend(string Name)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null && m_session.User.Category >= User.SecurityCategories.Operator)
            {
                m_session.ResetTimeout();

                Trend trend = null;

                foreach (Trend t in Server.DataLogger.Trends)
                {
                    if (m_session.Plant.ApplicationName.ToLower() == t.TrendID.ToLower() && t.Name.ToLower() == Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }


                if (trend != null)
                {

                    // The event is logged only when Clear reports success.
                    if (trend.Clear())
                    {
                        Server.Logs.AddEvent(string.Format(Resources.EVENT_DELETETREND, Name), Scada.Server.Logs.Logs.EventCategories.System, "", "", m_session.GetUser());

                        return ServiceResult.Success;
                    }
                    else
                    {
                        return ServiceResult.Failed;
                    }
                }

                return ServiceResult.Failed;
            }

            return ServiceResult.UnhautorizedUser;


        }


        /// <summary>
        /// Download without a column filter, so every column is included.
        /// </summary>
        public ServiceResult DownloadTrend(int clientRequestID, int serverID, out bool EndData, out byte[] data, out int oClientRequestID)
        {
            return DownloadTrend2(clientRequestID, serverID, null, out EndData, out data, out oClientRequestID);
        }

        /// <summary>
        /// Returns the next page of a query started by QueryTrend as a packed byte array. EndData
        /// true means the state has been removed and a new query is needed. An unknown serverID
        /// returns Failed.
        /// </summary>
        public ServiceResult DownloadTrend2(int clientRequestID, int serverID, int[] columnfilter, out bool EndData, out byte[] data, out int oClientRequestID)
        {
            data = null;
            EndData = true;

            oClientRequestID = clientRequestID;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                m_session.ResetTimeout();

                lock (Server.DataLogger.DBSyncro)
                {

                    ServerTrendState sts = null;

                    foreach (ServerTrendState s in m_trendstates.Values)
                    {
                        if (s.ID == serverID)
                        {
                            sts = s;
                            break;
                        }
                    }

                    if (sts != null)
                    {
                        EndData = false;

                        // Only QueryType None produces data; any other query type ends at once
                        // with no data.
                        if (sts.Query.QueryType == TrendQueryType.None)
                        {
                            int recordlen;
                            if (columnfilter == null)
                            {
                                // Each record has 8 timestamp bytes plus 9 bytes per column (8
                                // value bytes and 1 quality byte): 3 data columns and 1 reference
                                // line give 4 * 9 + 8 = 44 bytes. A column filter replaces the
                                // data column count with its length; reference lines are always
                                // counted.
                                recordlen = (sts.Trend.Columns.Count + sts.Trend.TrendLineColumns.Count) * (4 * 2 + 1) + 2 * 4;
                            }
                            else
                            {
                                recordlen = (columnfilter.Length + sts.Trend.TrendLineColumns.Count) * (4 * 2 + 1) + 2 * 4;
                            }

                            // A page holds about 10000 bytes but never fewer than 10 records:
                            // 44-byte records give 227 per page, while 2000-byte records would
                            // give 5, raised to 10.
                            int datamaxrecords = Math.Max(10000 / recordlen, 10);

                            DateTime startbandquery = DateTime.MinValue;
                            DateTime endbandquery = DateTime.MaxValue;
                            TrendSample[] ts = null;


                            if (sts.Query.Aggregation == TrendAggregationType.None)
                            {
                                startbandquery = sts.Query.StartDate;
                                endbandquery = sts.Query.EndDate;
                                // Raw query: GetInterval returns at most one page, and StartDate
                                // moves to one second after the last sample so the next call
                                // carries on from there.
                                ts = sts.Trend.GetInterval(startbandquery, endbandquery, datamaxrecords, columnfilter);

                                if (ts.Length != 0)
                                {
                                    sts.Query.StartDate = ts[ts.Length - 1].TimeStamp.AddSeconds(1);
                                }


                            }
                            else if(sts.Query.Aggregation == TrendAggregationType.Average_PerDay || sts.Query.Aggregation == TrendAggregationType.Integration_PerDay || sts.Query.Aggregation == TrendAggregationType.IntegrationAverage_PerDay)
                            {
                                // Per-day aggregation widens the band to whole days, from 00:00:00
                                // of the start day to 23:59:59 of the end day, and reads it
                                // without a limit. If more than a page is found, StartDate moves
                                // to sample number datamaxrecords; otherwise it moves one day past
                                // the last sample.
                                startbandquery = new DateTime(sts.Query.StartDate.Year, sts.Query.StartDate.Month, sts.Query.StartDate.Day, 0,0,0);
                                endbandquery = new DateTime(sts.Query.EndDate.Year, sts.Query.EndDate.Month, sts.Query.EndDate.Day, 23,59,59);
                                ts = sts.Trend.GetInterval(startbandquery, endbandquery, int.MaxValue, columnfilter);

                                if (ts.Length > datamaxrecords)
                                {
                                    sts.Query.StartDate = ts[datamaxrecords].TimeStamp;
                                }
                                else if(ts.Length != 0)
                                {
                                    sts.Query.StartDate = ts[ts.Length - 1].TimeStamp.AddSeconds(60*60*24);
                                }

                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.Average_PerHour || sts.Query.Aggregation == TrendAggregationType.Integration_PerHour || sts.Query.Aggregation == TrendAggregationType.IntegrationAverage_PerHour)
                            {
                                // Per-hour uses the same scheme, with the band widened to whole
                                // hours and a one-hour step past the last sample.
                                startbandquery = new DateTime(sts.Query.StartDate.Year, sts.Query.StartDate.Month, sts.Query.StartDate.Day, sts.Query.StartDate.Hour, 0, 0);
                                endbandquery = new DateTime(sts.Query.EndDate.Year, sts.Query.EndDate.Month, sts.Query.EndDate.Day, sts.Query.EndDate.Hour, 59, 59);
                                ts = sts.Trend.GetInterval(startbandquery, endbandquery, int.MaxValue, columnfilter);

                                if (ts.Length > datamaxrecords)
                                {
                                    sts.Query.StartDate = ts[datamaxrecords].TimeStamp;
                                }
                                else if (ts.Length != 0)
                                {
                                    sts.Query.StartDate = ts[ts.Length - 1].TimeStamp.AddSeconds(60 * 60 );
                                }

                            }else if(sts.Query.Aggregation == TrendAggregationType.Average_PerMonth || sts.Query.Aggregation == TrendAggregationType.Integration_PerMonth || sts.Query.Aggregation == TrendAggregationType.IntegrationAverage_PerMonth)
                            {
                                // Per-month: the band runs from the first day of the start month
                                // to the last second of the end month. The step past the last
                                // sample is the length of the end month in days, e.g. 30 for
                                // April.
                                startbandquery = new DateTime(sts.Query.StartDate.Year, sts.Query.StartDate.Month, 1, 0, 0, 0);
                                endbandquery = new DateTime(sts.Query.EndDate.Year, sts.Query.EndDate.Month, DateTime.DaysInMonth(sts.Query.EndDate.Year, sts.Query.EndDate.Month), 23, 59, 59);
                                ts = sts.Trend.GetInterval(startbandquery, endbandquery, int.MaxValue, columnfilter);

                                if (ts.Length > datamaxrecords)
                                {
                                    sts.Query.StartDate = ts[datamaxrecords].TimeStamp;
                                }
                                else if (ts.Length != 0)
                                {
                                    sts.Query.StartDate = ts[ts.Length - 1].TimeStamp.AddSeconds(DateTime.DaysInMonth(sts.Query.EndDate.Year, sts.Query.EndDate.Month) * 60 * 60 * 24);
                                }
                            }

                            // Aggregate gets the band start. Average passes false,false,
                            // Integration true,false and IntegrationAverage true,true. Per-day
                            // passes 86400 with no interval type, and per-month and per-hour pass
                            // 0 with Monthly or Hour.
                            if (sts.Query.Aggregation == TrendAggregationType.Average_PerDay)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, false, false, sts.Trend, 60 * 60 * 24, Trend.AggregationIntevalType.None);
                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.Integration_PerDay)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, true, false, sts.Trend, 60 * 60 * 24, Trend.AggregationIntevalType.None);
                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.IntegrationAverage_PerDay)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, true, true, sts.Trend, 60 * 60 * 24, Trend.AggregationIntevalType.None);
                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.Average_PerMonth)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, false, false, sts.Trend, 0, Trend.AggregationIntevalType.Monthly);
                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.Integration_PerMonth)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, true, false, sts.Trend, 0, Trend.AggregationIntevalType.Monthly);
                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.IntegrationAverage_PerMonth)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, true, true, sts.Trend, 0, Trend.AggregationIntevalType.Monthly);
                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.Average_PerHour)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, false, false, sts.Trend, 0, Trend.AggregationIntevalType.Hour);
                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.Integration_PerHour)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, true, false, sts.Trend, 0, Trend.AggregationIntevalType.Hour);
                            }
                            else if (sts.Query.Aggregation == TrendAggregationType.IntegrationAverage_PerHour)
                            {
                                ts = Trend.Aggregate(ts, startbandquery, true, true, sts.Trend, 0, Trend.AggregationIntevalType.Hour);
                            }

                            // The buffer is sized from recordlen, so every sample must carry as
                            // many values as the record length counted.
                            if (ts.Length != 0)
                            {
                                data = new byte[recordlen * ts.Length];
                                int indb = 0;
                                for (int i = 0; i < ts.Length; i++)
                                {
                                    // Timestamp bytes in order: hundredths of a second, second,
                                    // minute, hour, day, month, year % 100, year / 100. A time of
                                    // 14:05:30.250 starts with 25, 30, 5, 14.
                                    data[indb++] = (byte)(ts[i].TimeStamp.Millisecond / 10);
                                    data[indb++] = (byte)ts[i].TimeStamp.Second;
                                    data[indb++] = (byte)(ts[i].TimeStamp.Minute);
                                    data[indb++] = (byte)(ts[i].TimeStamp.Hour);
                                    data[indb++] = (byte)(ts[i].TimeStamp.Day);
                                    data[indb++] = (byte)(ts[i].TimeStamp.Month);
                                    data[indb++] = (byte)(ts[i].TimeStamp.Year % 100);
                                    data[indb++] = (byte)(ts[i].TimeStamp.Year / 100);

                                    // Each value adds the eight bytes BitConverter gives for it,
                                    // then only the low byte of its quality, so quality codes
                                    // above 255 lose their upper bits.
                                    for (int j = 0; j < ts[i].Values.Length; j++)
                                    {
                                        byte[] bb = BitConverter.GetBytes(ts[i].Values[j]);
                                        data[indb++] = bb[0];
                                        data[indb++] = bb[1];
                                        data[indb++] = bb[2];
                                        data[indb++] = bb[3];
                                        data[indb++] = bb[4];
                                        data[indb++] = bb[5];
                                        data[indb++] = bb[6];
                                        data[indb++] = bb[7];
                                        bb = BitConverter.GetBytes((int)(short)ts[i].Qualities[j]);
                                        data[indb++] = bb[0];
                                    }
                                }

                                // A page shorter than datamaxrecords marks the end; after
                                // aggregation this compares the aggregated count.
                                if (ts == null || ts.Length < datamaxrecords)
                                {
                                    EndData = true;
                                }
                            }
                            else
                            {
                                EndData = true;
                            }
                        }
                        else
                        {
                            EndData = true;
                        }

                        // Finished queries are removed here, so a later download with the same
                        // serverID returns Failed.
                        if (EndData)
                        {
                            m_trendstates.Remove(sts.ID);
                        }


                        return ServiceResult.Success;
                    }


                    return ServiceResult.Failed;
                }
            }

            return ServiceResult.Failed;
        }


        /// <summary>
        /// Finds the named trend of the open plant and passes the command and its three parameters
        /// to Trend.QueryDB, returning its JSON text. A false return or an unknown trend gives
        /// Failed.
        /// </summary>
        public ServiceResult QueryDB(string trendname, string command, string param1, string param2, string param3, out string jsonObject)
        {
            jsonObject = "";

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                m_session.ResetTimeout();

                lock (Server.DataLogger.DBSyncro)
                {

                    Trend trend = null;

                    foreach (Trend t in Server.DataLogger.Trends)
                    {
                        if (m_session.Plant.ApplicationName.ToLower() == t.TrendID.ToLower() && t.Name.ToLower() == trendname.ToLower())
                        {
                            trend = t;
                            break;
                        }
                    }


                    if (trend != null)
                    {
                        return trend.QueryDB(trendname, command, param1, param2, param3, out jsonObject) ? ServiceResult.Success : ServiceResult.Failed;
                    }
                    else
                    {
                        return ServiceResult.Failed;
                    }
                }
            }

            return ServiceResult.Failed;
        }




        /// <summary>
        /// Needs GlobalView or higher and an open plant; the channel name is passed through
        /// unchecked.
        /// </summary>
        public ServiceResult ResetChannelStatistics(string channelname)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null && m_session.User.Category >= User.SecurityCategories.GlobalView)
            {
                Server.OPCNetServer.ResetChannelStatistics(channelname);

                return ServiceResult.Success;
            }

            return ServiceResult.Failed;
        }


        /// <summary>
        /// Copies every channel's statistics from the OPCNet server into descriptors, stamping each
        /// with the server's current time. Any logged-in user with an open plant may call it.
        /// </summary>
        public ServiceResult GetChannelsStatus(out List<ChannelStatusDescriptor> channels)
        {
            channels = new List<ChannelStatusDescriptor>();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                foreach (ChannelStatistics cs in Server.OPCNetServer.GetStatistics())
                {
                    ChannelStatusDescriptor nd = new ChannelStatusDescriptor();

                    nd.ChannelName = cs.ChannelName;
                    nd.Connected = cs.Connected;
                    nd.TotalDataSent = cs.TotalDataSent;
                    nd.TotalDataReceived = cs.TotalDataReceived;
                    nd.TotalRequests = cs.TotalRequests;
                    nd.TotalTimeoutResponses = cs.TotalTimeoutResponses;
                    nd.TotalResponses = cs.TotalResponses;
                    nd.TotalGoodResponses = cs.TotalGoodResponses;
                    nd.Reconnections = cs.Reconnections;
                    nd.AverageTimeResponse = cs.AverageTimeResponse;
                    nd.TotalBadResponses = cs.TotalBadResponses;
                    nd.ConnectionStart = cs.ConnectionStart;
                    nd.LastDisconnection = cs.LastDisconnection;
                    nd.Disconnections = cs.Disconnections;
                    nd.StatisticsStart = cs.StatisticsStart;
                    nd.MaxTimeResponse = cs.MaxTimeResponse;
                    nd.MinTimeResponse = cs.MinTimeResponse;
                    nd.TotalExtraTimeouts = cs.TotalExtraTimeouts;
                    nd.QueueActions = cs.QueueActions;
                    nd.MaxQueueActions = cs.MaxQueueActions;

                    nd.ActualServerTime = DateTime.Now;
                    nd.Info = cs.Info;
                    channels.Add(nd);
                }

                return ServiceResult.Success;
            }

            return ServiceResult.Failed;
        }


        /// <summary>
        /// Returns the same channel list as GetChannelsStatus. serverdiagnostic comes back as a new
        /// object with no fields set.
        /// </summary>
        public ServiceResult GetDiagnotics(out ServerDiagnostic serverdiagnostic, out List<ChannelStatusDescriptor> channels)
        {
            channels = new List<ChannelStatusDescriptor>();
            serverdiagnostic = new ServerDiagnostic();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            // Allowed for GlobalView or higher with a plant, or for a session opened under the
            // agent session name (ignoring case) even when nobody is logged in.
            if ((m_session.User != null && m_session.Plant != null && m_session.User.Category >= User.SecurityCategories.GlobalView )|| ( m_session != null && m_session.SessionName.Equals("SelriVo Agent", StringComparison.InvariantCultureIgnoreCase)))
            {
                foreach (ChannelStatistics cs in Server.OPCNetServer.GetStatistics())
                {
                    ChannelStatusDescriptor nd = new ChannelStatusDescriptor();

                    nd.ChannelName = cs.ChannelName;
                    nd.Connected = cs.Connected;
                    nd.TotalDataSent = cs.TotalDataSent;
                    nd.TotalDataReceived = cs.TotalDataReceived;
                    nd.TotalRequests = cs.TotalRequests;
                    nd.TotalTimeoutResponses = cs.TotalTimeoutResponses;
                    nd.TotalResponses = cs.TotalResponses;
                    nd.TotalGoodResponses = cs.TotalGoodResponses;
                    nd.Reconnections = cs.Reconnections;
                    nd.AverageTimeResponse = cs.AverageTimeResponse;
                    nd.TotalBadResponses = cs.TotalBadResponses;
                    nd.ConnectionStart = cs.ConnectionStart;
                    nd.LastDisconnection = cs.LastDisconnection;
                    nd.Disconnections = cs.Disconnections;
                    nd.StatisticsStart = cs.StatisticsStart;
                    nd.MaxTimeResponse = cs.MaxTimeResponse;
                    nd.MinTimeResponse = cs.MinTimeResponse;
                    nd.TotalExtraTimeouts = cs.TotalExtraTimeouts;
                    nd.QueueActions = cs.QueueActions;
                    nd.MaxQueueActions = cs.MaxQueueActions;

                    nd.ActualServerTime = DateTime.Now;
                    nd.Info = cs.Info;
                    channels.Add(nd);
                }

                return ServiceResult.Success;
            }

            return ServiceResult.Failed;
        }

        
        /// <summary>
        /// Gathers scheduler group names and scans the server's Xaml folder for scheduler and clock
        /// controls bound to items. Any logged-in user with an open plant, or the agent session,
        /// may call it; schedulers above the user's read level are left out. Controls are
        /// deduplicated by bound item id across all files, and a malformed file or node is skipped
        /// without a trace. Failed means the Xaml folder is missing.
        /// </summary>
        public ServiceResult GetSchedulersAndTimeData(out List<string> schedulergroupnames, out List<SchedulerEntityData> schedulers, out List<ClockEntityData> clocks)
        {
            schedulers = new List<SchedulerEntityData>();
            // Group names come from the server-level Configuration.xml. If it loads but lists
            // none, or fails to load, five default names are used; if the file does not exist the
            // list stays empty.
            schedulergroupnames = new List<string>(8);

            clocks = new List<ClockEntityData>();

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }


            if ((m_session.User != null && m_session.Plant != null && m_session.User.Category >= User.SecurityCategories.Undefined) || (m_session != null && m_session.SessionName.Equals("SelriVo Agent", StringComparison.InvariantCultureIgnoreCase)))
            {
                lock (Server.Syncro)
                {
                    FileInfo fc = new FileInfo(Server.StartupPath + "/Configuration.xml");

                    if (fc.Exists)
                    {
                        try
                        {
                            PlantConfiguration dc = Scada.Server.Configurations.PlantConfiguration.Load(fc.FullName);

                            foreach (String sgn in dc.SchedulersGroup)
                            {
                                schedulergroupnames.Add(sgn);
                            }

                            if (schedulergroupnames.Count == 0)
                            {
                                schedulergroupnames.Add("Programmi Orari");
                                schedulergroupnames.Add("Gruppo 2");
                                schedulergroupnames.Add("Gruppo 3");
                                schedulergroupnames.Add("Gruppo 4");
                                schedulergroupnames.Add("Gruppo 5");
                            }
                        }
                        catch
                        {

                            schedulergroupnames.Add("Programmi Orari");
                            schedulergroupnames.Add("Gruppo 2");
                            schedulergroupnames.Add("Gruppo 3");
                            schedulergroupnames.Add("Gruppo 4");
                            schedulergroupnames.Add("Gruppo 5");
                        }
                    }
                    // The scan reads every .xaml file directly in this folder, in the order
                    // GetFiles returns them, and the first file to bind an item wins.
                    DirectoryInfo di = new DirectoryInfo(Server.StartupPath + "/Xaml");

                    if (di.Exists)
                    {
                        //Legge tutti gli file xaml e cerca gli entites

                        List<String> jobDone = new List<String>();

                        foreach (FileInfo fi in di.GetFiles("*.xaml"))
                        {
                            XmlDocument xaml = null;

                            try
                            {
                                xaml = new XmlDocument();
                                xaml.Load(fi.FullName);

                                // Files whose text contains Device="Touch" are skipped entirely.
                                if (xaml.InnerXml.Contains("Device=\"Touch\""))
                                {
                                    continue;
                                }

                                // Only direct children of the root element are examined.
                                foreach (XmlNode n in xaml.DocumentElement.ChildNodes)
                                {
                                    if (n.Name == "sei:Scheduler" || n.Name == "sei:SAScheduler")
                                    {
                                        //Considera solo gli Schedulers per i quali l'utente è abilitato a vederli

                                        try
                                        {
                                            // Daily SA schedulers are skipped. An SAScheduler
                                            // without an IsDaily attribute throws here and is
                                            // dropped by the catch below.
                                            if (n.Name == "sei:SAScheduler" && n.Attributes.GetNamedItem("IsDaily").Value.ToLower() == "true")
                                            {
                                                continue;
                                            }

                                            SchedulerEntityData sed = new SchedulerEntityData();
                                            sed.Description = n.Attributes.GetNamedItem("Description").Value;
                                            XmlNode xn = n.Attributes.GetNamedItem("Bands");

                                            if (xn != null)
                                            {
                                                // Bands, Holidays and Festivities are optional
                                                // attributes; when absent, the SchedulerEntityData
                                                // defaults stay.
                                                sed.MaxBands = int.Parse(xn.Value);
                                            }
                                            xn = n.Attributes.GetNamedItem("Holidays");
                                            if (xn != null)
                                            {
                                                sed.MaxHolidays = int.Parse(xn.Value);
                                            }
                                            xn = n.Attributes.GetNamedItem("Festivities");
                                            if (xn != null)
                                            {
                                                sed.MaxFestivities = int.Parse(xn.Value);
                                            }
                                            // Type 0 marks a Scheduler control and 1 an
                                            // SAScheduler.
                                            if (n.Name == "sei:Scheduler")
                                            {
                                                sed.Type = 0;
                                            }
                                            else if (n.Name == "sei:SAScheduler")
                                            {
                                                sed.Type = 1;
                                            }

                                            xn = n.Attributes.GetNamedItem("GroupIndex");

                                            if (xn != null)
                                            {
                                                sed.GroupIndex = int.Parse(xn.Value);
                                                // Group index 254 keeps the scheduler out of the
                                                // list.
                                                if (sed.GroupIndex == 254)
                                                {
                                                    continue;
                                                }
                                            }
                                            xn = n.Attributes.GetNamedItem("GroupOrder");
                                            if (xn != null)
                                            {
                                                sed.GroupOrder = int.Parse(xn.Value);
                                            }
                                            xn = n.Attributes.GetNamedItem("BandColor");
                                            if (xn != null)
                                            {
                                                // BandColor drops its first character and parses the
                                                // rest as hex: '#FF00FF00' gives 0xFF00FF00.
                                                sed.Color = Convert.ToUInt32(xn.Value.Substring(1, xn.Value.Length - 1), 16);
                                            }
                                            xn = n.Attributes.GetNamedItem("SecurityReadLevel");

                                            if (xn != null)
                                            {
                                                // The required read level is compared with the
                                                // numeric user category; a higher requirement hides
                                                // the scheduler.
                                                if (((int)m_session.User.Category) < int.Parse(xn.Value))
                                                {
                                                    continue;
                                                }
                                            }
                                            xn = n.Attributes.GetNamedItem("SecurityWriteLevel");

                                            if (xn != null)
                                            {
                                                sed.WriteLevel = int.Parse(xn.Value);
                                            }

                                            //Legge l'itemid 
                                            foreach (XmlNode sxn in n.ChildNodes)
                                            {
                                                // The item comes from the IsOn property element when
                                                // it holds exactly one boolean binding; the first
                                                // such element ends the search for this node.
                                                if (sxn.Name == "sei:Scheduler.IsOn" || sxn.Name == "sei:SAScheduler.IsOn")
                                                {
                                                    //Risale all'itemID 
                                                    if (sxn.ChildNodes.Count == 1 && sxn.ChildNodes[0].Name == "ser:SEBooleanBinding")
                                                    {
                                                        // The text before the first colon is replaced by
                                                        // CH0_Scada wherever it occurs in the id:
                                                        // 'PLC1:Prog[On]' becomes 'CH0_Scada:Prog[On]'.
                                                        string itemid = sxn.ChildNodes[0].Attributes.GetNamedItem("ItemID").Value;
                                                        int pos = itemid.IndexOf(":");
                                                        if (pos > 0)
                                                        {
                                                            itemid = itemid.Replace(itemid.Substring(0, pos), "CH0_Scada");
                                                        }

                                                        // An id already taken by an earlier control ends the
                                                        // search for this node without adding it.
                                                        if (jobDone.Contains(itemid))
                                                        {
                                                            break;
                                                        }

                                                        // The stored ItemID is cut at the first '[', so the
                                                        // example above yields 'CH0_Scada:Prog'. An id
                                                        // without '[' throws, and the node is skipped.
                                                        sed.ItemID = itemid.Substring(0, itemid.IndexOf("["));

                                                        schedulers.Add(sed);
                                                        jobDone.Add(itemid);
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                        catch
                                        {
                                        }
                                    }
                                    else if (n.Name == "sei:Clock")
                                    {
                                        try
                                        {
                                            foreach (XmlNode sxn in n.ChildNodes)
                                            {
                                                if (sxn.Name == "sei:Clock.Text")
                                                {
                                                    if (sxn.ChildNodes.Count == 1 && sxn.ChildNodes[0].Name == "ser:SEDateTimeBinding")
                                                    {
                                                        ClockEntityData Ced = new ClockEntityData();

                                                        // Clock ids are used as they stand, without the
                                                        // prefix replacement or the cut applied to
                                                        // schedulers.
                                                        string itemid = sxn.ChildNodes[0].Attributes.GetNamedItem("ItemID").Value;

                                                        if (jobDone.Contains(itemid))
                                                        {
                                                            break;
                                                        }
                                                        Ced.ItemID = itemid;

                                                        clocks.Add(Ced);
                                                        jobDone.Add(Ced.ItemID);
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                        catch
                                        {
                                        }
                                    }
                                }
                            }
                            catch
                            {
                            }
                        }

                        return ServiceResult.Success;
                    }

                    return ServiceResult.Failed;
                }
            }

            return ServiceResult.Failed;
        }



        /// <summary>
        /// Lists user files of the open plant, using the index Filesystem.xml in that plant's
        /// UsersFiles folder. The folder and an empty index are created on first use. A file is
        /// returned when its idFilter equals the filter's and it was created either at a lower
        /// level than the user's category, or at the same level by the same username.
        /// </summary>
        public ServiceResult FileSystemBrowse(string token, FileSystemFilter filter, out List<FileDescriptor> files)
        {
            files = null;

            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                lock (Server.Syncro)
                {
                    try
                    {
                        // Each plant has its own file store under the startup path.
                        string workingpath = Server.StartupPath + "/Plants/" + this.Session.Plant.ApplicationName + "/UsersFiles";

                        DirectoryInfo di = new DirectoryInfo(workingpath);

                        if (!di.Exists)
                        {
                            di.Create();
                        }

                        // Writing an empty index first lets the Load below succeed for a brand-new
                        // store.
                        if (!(new FileInfo(di + "/Filesystem.xml")).Exists)
                        {
                            Scada.Server.FileSystem.FileSystem.Save(di + "/Filesystem.xml", new Scada.Server.FileSystem.FileSystem());
                        }

                        Scada.Server.FileSystem.FileSystem fs = Scada.Server.FileSystem.FileSystem.Load(di + "/Filesystem.xml");

                        files = new List<FileDescriptor>();
                        foreach (FileDescriptor f in fs.Files)
                        {
                            // A level-2 user sees level-1 files and only its own level-2 files,
                            // never files created at level 3.
                            if ((f.idFilter == filter.idFilter) &&
                                (((int)m_session.User.Category > f.UserLevelCreated) ||
                                ((f.idFilter == filter.idFilter) && (int)m_session.User.Category == f.UserLevelCreated &&
                                m_session.User.UserName == f.UsernameCreated)))
                            {
                                try
                                {
                                    // The file text is read whole into RawFile on the index entry;
                                    // an unreadable file drops only that entry.
                                    f.RawFile = System.IO.File.ReadAllText(workingpath + "/" + f.FileName);
                                    files.Add(f);
                                }
                                catch (Exception)
                                {

                                }
                            }
                        }

                        return ServiceResult.Success;
                    }
                    catch
                    {

                    }
                }
            }

            return ServiceResult.Failed;
        }

        /// <summary>
        /// Deletes the first index entry whose FileName matches exactly, together with its file on
        /// disk, and saves the index. An unknown name, or any exception, gives Failed.
        /// </summary>
        public ServiceResult FileSystemDelete(string token, string filename)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                lock (Server.Syncro)
                {
                    try
                    {
                        string workingpath = Server.StartupPath + "/Plants/" + this.Session.Plant.ApplicationName + "/UsersFiles";

                        DirectoryInfo di = new DirectoryInfo(workingpath);

                        Scada.Server.FileSystem.FileSystem fs = Scada.Server.FileSystem.FileSystem.Load(di + "/Filesystem.xml");

                        FileDescriptor fileToRemove = null;
                        foreach (FileDescriptor f in fs.Files)
                        {
                            if (f.FileName == filename)
                            {
                                fileToRemove = f;
                                break;
                            }
                        }

                        if (fileToRemove != null)
                        {
                            (new FileInfo(workingpath + "/" + filename)).Delete();

                            // The disk file is removed before the index entry, and the index is
                            // saved last.
                            fs.Files.Remove(fileToRemove);
                            Scada.Server.FileSystem.FileSystem.Save(di + "/Filesystem.xml", fs);
                            return ServiceResult.Success;
                        }
                    }
                    catch
                    {

                    }
                }
            }

            return ServiceResult.Failed;
        }

        /// <summary>
        /// Saves an existing file or creates a new one in the open plant's UsersFiles store. A
        /// FileName found in the index rewrites the content and updates the entry's name and modify
        /// date. An empty or null FileName creates a new entry with a generated name and the
        /// caller's username and level. A non-empty name missing from the index is neither saved
        /// nor created, and the method returns Failed.
        /// </summary>
        public ServiceResult FileSystemCreateOrSave(string token, FileDescriptor newfile)
        {
            if (m_session == null)
            {
                return ServiceResult.Failed;
            }

            if (m_session.User != null && m_session.Plant != null)
            {
                lock (Server.Syncro)
                {
                    try
                    {
                        string workingpath = Server.StartupPath + "/Plants/" + this.Session.Plant.ApplicationName + "/UsersFiles";

                        DirectoryInfo di = new DirectoryInfo(workingpath);

                        Scada.Server.FileSystem.FileSystem fs = Scada.Server.FileSystem.FileSystem.Load(di + "/Filesystem.xml");

                        FileDescriptor fileToChange = null;
                        foreach (FileDescriptor f in fs.Files)
                        {
                            if (f.FileName == newfile.FileName)
                            {
                                fileToChange = f;
                                break;
                            }
                        }

                        if (fileToChange != null)//si salva
                        {
                            (new FileInfo(workingpath + "/" + newfile.FileName)).Delete();
                            // The old file is deleted first, then the index is saved, then the new
                            // content is written under the same name.
                            fileToChange.ModifyDate = DateTime.Now;
                            fileToChange.FileName = newfile.FileName;
                            fileToChange.Name = newfile.Name;
                            Scada.Server.FileSystem.FileSystem.Save(di + "/Filesystem.xml", fs);
                            System.IO.File.WriteAllText(workingpath + "/" + newfile.FileName, newfile.RawFile);
                            return ServiceResult.Success;
                        }
                        else if (fileToChange == null)//si crea un nuovo file
                        {

                            // Only a nameless descriptor counts as a new file; the server picks
                            // the name.
                            if (newfile.FileName == "" || newfile.FileName == null)//se non ha già un nome
                            {
                                newfile.FileName = FileDescriptor.GetUniqueFileName();
                                newfile.UsernameCreated = m_session.User.UserName;
                                // The byte cast stores the category's numeric value, which
                                // FileSystemBrowse later compares with the reader's category.
                                newfile.UserLevelCreated =  (byte)m_session.User.Category ;
                                newfile.CreatedDate = DateTime.Now;
                                newfile.ModifyDate = DateTime.Now;
   
                                fs.Files.Add(newfile);

                                Scada.Server.FileSystem.FileSystem.Save(di + "/Filesystem.xml", fs);
                                System.IO.File.WriteAllText(di + "/" + newfile.FileName, newfile.RawFile);

                                return  ServiceResult.Success;
                            }
                        }
                    }
                    catch
                    {

                    }
                }
            }

            return ServiceResult.Failed;
        }

        #endregion Public Methods

        // Data Change Callback

        internal void OnDataChanged(object sender, OPCNetGroup.DataChangedEventArgs e)
        {
            // Handler for DataChanged of every group this instance created. Once a callback has
            // failed, updates are dropped here without trying the channel again.
            if (m_clientFaulted)
                return;

            // Values are repacked into DataValue entries holding value, timestamp and quality
            // (narrowed to short), and sent with the client handles and the client's group handle.
            DataValue[] values = new DataValue[e.ClientHandles.Length];
            int[] newCHs = new int[e.ClientHandles.Length];

            for (int i = 0; i < values.Length; i++)
            {
                newCHs[i] = e.ClientHandles[i];
                values[i].Value = e.DataValues[i];
                values[i].Timestamp = e.Timestamps[i];
                values[i].Quality = (short)e.Qualities[i];
            }

            try
            {
                // BeginDataChanged starts an asynchronous callback with no completion handler.
                // Only exceptions raised while starting it are caught; they mark this instance and
                // its session as faulted.
                m_client.BeginDataChanged(e.GroupHandleClient, newCHs, values, null, null);
            }
            catch (Exception)
            {
                m_clientFaulted = true;

                if (m_session != null)
                    m_session.SetFaultState();
            }
        }

        #region Internal Methods

        /// <summary>
        /// Serves a cross-domain access policy as XML that admits requests from any domain, with
        /// any headers, to every path under the root. No session is needed.
        /// </summary>
        public System.IO.Stream GetClientAccessPolicy()
        {
            WebOperationContext.Current.OutgoingResponse.ContentType = "application/xml";

            string ret = @"<?xml version=""1.0"" encoding=""utf-8""?>
              <access-policy>
                  <cross-domain-access>
                    <policy>
                      <allow-from http-request-headers=""*"">
                        <domain uri=""*""/>
                      </allow-from>
                      <grant-to>
                        <resource path=""/"" include-subpaths=""true""/>
                      </grant-to>
                    </policy>
                  </cross-domain-access>
                </access-policy>";

            return new MemoryStream(Encoding.UTF8.GetBytes(ret));

        }

        /// <summary>
        /// For one specific OPC server name, rewrites dotted paths into a 'first:middle[last]'
        /// form: 'A.B.C' becomes 'A:B[C]', 'A.B.C.D' becomes 'A:B.C[D]' and 'A.C' becomes 'A:[C]'.
        /// Paths ending in ']', paths without a dot after the first character, and every path of
        /// another server are returned unchanged.
        /// </summary>
        private string ConvertOPCPath(string opcservername, string path)
        {
            string ret = path;

            if (opcservername == "CTI.OPC.ServerDA.3")
            {
                if (path.Substring(path.Length - 1, 1) == "]")
                {
                    return path;
                }

                int pos = path.IndexOf('.');
                int pos2 = path.LastIndexOf('.');

                if (pos > 0 && pos2 >= pos)
                {
                    ret = path.Substring(0, pos);
                    ret += ":";
                    if (pos < pos2)
                    {
                        ret += path.Substring(pos + 1, pos2 - pos - 1);
                    }
                    ret += "[";
                    ret += path.Substring(pos2 + 1);
                    ret += "]";
                }
            }

            return ret;
        }

        /// <summary>
        /// Text form of a written value for the event log. Object arrays show every element
        /// converted to a byte; DateTime uses the current culture's short date and long time; other
        /// values use ToString. Null input, or any conversion error such as an element above 255,
        /// returns null.
        /// </summary>
        private string ConvertToString(object value)
        {
            try
            {
                if (value == null)
                {
                    return null;
                }

                if (value is byte[])
                {
                    string ret = "[";
                    byte[] b = (byte[])value;

                    // Byte arrays show at most their first ten bytes, as two-digit decimals: {5,
                    // 200} gives '[05,200]'.
                    int maxlen = Math.Min(10, b.Length);

                    for (int i = 0; i < maxlen; i++)
                    {
                        ret += string.Format("{0:00}", b[i]);

                        if (i < (maxlen - 1))
                        {
                            ret += ",";
                        }
                    }

                    ret += "]";

                    return ret;
                }

                if (value is object[])
                {
                    string ret = "[";
                    object[] b = (object[])value;

                    for (int i = 0; i < b.Length; i++)
                    {
                        ret += string.Format("{0:00}", Convert.ToByte(b[i]));

                        if (i < b.Length - 1)
                        {
                            ret += ",";
                        }
                    }

                    ret += "]";

                    return ret;
                }

                if (value is DateTime)
                {
                    return ((DateTime)value).ToShortDateString() + " " + ((DateTime)value).ToLongTimeString();
                }

                return value.ToString();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Maps a type name string to the matching COM variant type. Names must match exactly,
        /// including the System. prefix. Byte arrays map to VT_ARRAY combined with VT_UI1, and any
        /// unlisted name maps to VT_EMPTY.
        /// </summary>
        private System.Runtime.InteropServices.VarEnum ConvertOPCType(string typename)
        {
            if (typename == "System.String")
            {
                return System.Runtime.InteropServices.VarEnum.VT_BSTR;
            }
            else if (typename == "System.Boolean")
            {
                return System.Runtime.InteropServices.VarEnum.VT_BOOL;
            }
            else if (typename == "System.Byte")
            {
                return System.Runtime.InteropServices.VarEnum.VT_UI1;
            }
            else if (typename == "System.SByte")
            {
                return System.Runtime.InteropServices.VarEnum.VT_I1;
            }
            else if (typename == "System.UInt16")
            {
                return System.Runtime.InteropServices.VarEnum.VT_UI2;
            }
            else if (typename == "System.Int16")
            {
                return System.Runtime.InteropServices.VarEnum.VT_I2;
            }
            else if (typename == "System.UInt32")
            {
                return System.Runtime.InteropServices.VarEnum.VT_UI4;
            }
            else if (typename == "System.Int32")
            {
                return System.Runtime.InteropServices.VarEnum.VT_I4;
            }
            else if (typename == "System.UInt64")
            {
                return System.Runtime.InteropServices.VarEnum.VT_UI8;
            }
            else if (typename == "System.Int64")
            {
                return System.Runtime.InteropServices.VarEnum.VT_I8;
            }
            else if (typename == "System.Float")
            {
                return System.Runtime.InteropServices.VarEnum.VT_R4;
            }
            else if (typename == "System.Double")
            {
                return System.Runtime.InteropServices.VarEnum.VT_R8;
            }
            else if (typename == "System.Byte[]")
            {
                return System.Runtime.InteropServices.VarEnum.VT_ARRAY | System.Runtime.InteropServices.VarEnum.VT_UI1;
            }
            else if (typename == "System.DateTime")
            {
                return System.Runtime.InteropServices.VarEnum.VT_DATE;
            }

            return System.Runtime.InteropServices.VarEnum.VT_EMPTY;
        }


        #endregion Internal Methods
    }
}
