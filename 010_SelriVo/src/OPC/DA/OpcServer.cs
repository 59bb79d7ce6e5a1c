using System;
using System.Runtime.InteropServices;
using OpcRcw.Da;
using OpcRcw.Comn;
using LorleLor.OPC;
using LorleLor.OPC.DA;
using LorleLor.OPC.Exceptions;

namespace SelriVo.OPC.DA
{
    /// <summary>
    /// Represents the OPC Server: OPC Objects Server Interfaces pointer and configuration and status information
    /// </summary>
    public class OPCServer : IOPCShutdown {
        // Public
        /// <summary>
        /// OPC Groups Object, contains the groups where items and OPC data server processes are stored
        /// </summary>
        public OPCGroups Groups;
		/// <summary>
		/// OPC Item Browser Object Management
		/// </summary>
		public OPCBrowser Browser;
        internal object locker;
        /// <summary>
        /// Name of the OPC Server.
        /// </summary>
        private string m_Name;

        /// <summary>
        /// Handles counter
        /// </summary>
        internal static int g_handlescounter = 0x080000;

		/// <summary>
		/// OPC Data Server States. OPC_STATUS_RUNNING: The server is the executing state and 
		/// is fully operational. OPC_STATUS_FAILED: The server has encountered major errors 
		/// and is no longer able to function. OPC_STATUS_NOCONFIG: Although the server process 
		/// is running, the server has not received still its configuration information and is 
		/// unable to supply the data. OPC_STATUS_SUSPENDED: The communication with the auxiliary 
		/// controllers is suspended. OPC_STATUS_TEST: The server is functionally and running within 
		/// a test environment. OPC_STATUS_COMM_FAULT: The server has detected a problem 
		/// in the communication with one or more devices.
		/// </summary>
		public enum OPCServerState {
			/// <summary>
			/// Running
			/// </summary>
			OPC_STATUS_RUNNING = 1,
			/// <summary>
			/// Failed
			/// </summary>
			OPC_STATUS_FAILED  = 2,
			/// <summary>
			/// No configuracion
			/// </summary>
			OPC_STATUS_NOCONFIG  = 3,
			/// <summary>
			/// Suspendido
			/// </summary>
			OPC_STATUS_SUSPENDED  = 4,
			/// <summary>
			/// Test
			/// </summary>
			OPC_STATUS_TEST  = 5,
			/// <summary>
			/// Desconectado
			/// </summary>
			OPC_STATUS_COMM_FAULT  = 6
		};

		/// <summary>
		/// Specifications of the OPC Data Access Server
		/// OPCDA2_00 and OPCDA3_00 corresponde en cada caso a la especificación de la funcionalidad OPC Data 
		/// Access 2.0 u 3.0 respectivamente.
		/// </summary>
		public enum Specifications {
			/// <summary>
			/// OPC Data Access 2.0
			/// </summary>
			OPCDA2_00  = 0x2000,
			/// <summary>
			/// OPC Data Access 3.0
			/// </summary>
			OPCDA3_00  = 0x4000
		};

        /// <summary>
        /// The name of the OPC Server
        /// </summary>
        public string Name { get { return m_Name; } }

        /// <summary>
        /// Raised when the server requests the client to shut down
        /// </summary>
        public event ShutdownRequestEventHandler ShutdownRequested;


        #region OPC Objects and Interfaces

        /// <summary>
        /// OPC Server interface pointer
        /// </summary>
        private object m_OPCServer = null;
        /// <summary>
        /// Common interface pointer
        /// </summary>
        private IOPCCommon	m_IOPCCommon = null;  
        /// <summary>
        /// OPC Server interface pointer
        /// </summary>
        private IOPCServer m_IOPCServer = null;
		/// <summary>
		/// Connection points container interface pointer
		/// </summary>
        private IConnectionPointContainer organizacionPuntosConexion = null;
		/// <summary>
		/// Puntero a la interface del punto de conexión
		/// </summary>
        private IConnectionPoint m_ShutdownConnectionPoint = null;
		/// <summary>
		/// Interface pointer of the OPC Item Object Browser (2.0)
		/// </summary>
        private IOPCBrowseServerAddressSpace m_IOPCBrowseServerAddressSpace = null;
		/// <summary>
		/// Propierties of the Item Interface pointer
		/// </summary>
        private IOPCItemProperties m_IOPCItemProperties = null;
		/// <summary>
		/// Item IO interface pointer
		/// </summary>
        private IOPCItemIO m_IOPCItemIO = null;
		/// <summary>
		/// OPC Object browser interface pointer (3.0)
		/// </summary>
        private IOPCBrowse m_IOPCBrowse = null;

        #endregion

        #region OPC Status and Configuration variables

        /// <summary>
        /// Cookie of the connection established with the IOPCShutdown interface
        /// that could be used to break the connection
        /// </summary>
        private int	m_ShutdownCookie = 0;
        /// <summary>
        /// OPC Server information
        /// </summary>
        private String m_VendorInfo;
		/// <summary>
		/// Version number
		/// </summary>
        private String m_Version;
		/// <summary>
		/// DNS location of the OPC server
		/// </summary>
		private String m_DNS;
		/// <summary>
		/// OPC client name
		/// </summary>
		private String m_ClientName;
        /// <summary>
        /// Status of the server
        /// </summary>
        private OPCServerState m_State;
		/// <summary>
		/// Server functionality
		/// </summary>
		private Specifications m_OPCSpecification;
        /// <summary>
        /// Process start time
        /// </summary>
        private DateTime m_StartTime;
        /// <summary>
        /// Current system time
        /// </summary>
        private DateTime m_CurrentTime;
        /// <summary>
        /// Groups number in the server
        /// </summary>
        private Int32 m_GroupCount;
        /// <summary>
        /// Bandwidth of the server
        /// </summary>
        private Int32 m_BandWidth;

        #endregion


        #region Functions ---------------------------------------------------------------

        /// <summary>
        /// Class constructor
        /// </summary>
        /// <param name="OPCServerName">The name of the OPC Server</param>
        /// <param name="DNS">The location of the OPC Server</param>
        /// <param name="OPCspecification">Specifications of the OPC server</param>
        public OPCServer(string OPCServerName, string DNS, Specifications OPCspecification)
        {
            // Created before any other member so that every later lock, including the one in this
            // constructor, has an object to lock on.
            locker=new object();

            lock (locker)
            {
                m_Name = OPCServerName;
                m_DNS = DNS;
                m_OPCSpecification = OPCspecification;

                m_ShutdownCookie = 0;

                // Groups and Browser take this instance, so they must be built after name, host
                // and specification are set.
                Groups = new OPCGroups(this);
                Browser = new OPCBrowser(this);
            }
        }

        /// <summary>
        /// Establishes connection with the IOPCShutdown interface
        /// </summary>
        private void AdviseIOPCShutdown()
        {
            // The interface ID of IOPCShutdown selects the shutdown connection point; this object
            // implements that interface and is passed as the sink.
            Guid GUID_IOPCShutdown = typeof(IOPCShutdown).GUID;

            //Ask the connection point container to advise
            organizacionPuntosConexion.FindConnectionPoint(ref GUID_IOPCShutdown, out m_ShutdownConnectionPoint);

            // A server without a shutdown connection point is accepted: the cookie stays 0 and
            // Disconnect skips the Unadvise step.
            if (m_ShutdownConnectionPoint == null) return;

            m_ShutdownConnectionPoint.Advise(this, out m_ShutdownCookie);
        }

        /// <summary>
        /// Gets the interface pointer of the OPC server
        /// </summary>
        /// <param name="ID">Interface identifier requested</param>
        /// <returns>Interface pointer or null if the interface is not supported</returns>
        internal object QueryInterface(Interfaces ID)
        {

            // Stays null for any ID with no case here, including IOPCItemIO, so callers must check
            // for null.
            object result = null;

            switch (ID)
            {
                case Interfaces.IOPCCOMMON:
                    result = m_IOPCCommon;
                    break;
                case Interfaces.IOPCSERVER:
                    result = m_IOPCServer;
                    break;
                case Interfaces.IOPCBROWSESERVERADDRESSSPACE:
                    result = m_IOPCBrowseServerAddressSpace;
                    break;
                case Interfaces.IOPCBROWSE:
                    result = m_IOPCBrowse;
                    break;
                case Interfaces.IOPCITEMPROPERTIES:
                    result = m_IOPCItemProperties;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Connects to the OPC server interfaces
        /// </summary>
        public void Connect()
        {
            lock (locker)
            {
                //Activate Server interface pointers
                try
                {
                    //Get the Type for the server
                    Type tipo = Type.GetTypeFromProgID(m_Name, m_DNS, false);
                    // GetTypeFromProgID is called with throwOnError false, so an unknown ProgID
                    // comes back as null instead of raising an exception.
                    if( tipo == null )
                    {
                        throw(new OPCException(HRESULT.OPC_E_NOTFOUND, "OPC Server not found."));    
                    }

                    //Create an instance of the OPC server
                    m_OPCServer = Activator.CreateInstance(tipo);

                    //OPC server COM object
                    m_IOPCServer = (IOPCServer)m_OPCServer;
                    if (m_IOPCServer == null)
                    {
                        throw (new OPCException(HRESULT.CONNECT_E_NOCONNECTION, "OPC Server not connected."));    
                    }

                    //Connect the interface points
                    m_IOPCCommon = (IOPCCommon)m_OPCServer;

                    // A missing connection point container is not fatal; AdviseIOPCShutdown is
                    // still called afterwards and dereferences this field, so a null here surfaces
                    // as an exception there.
                    try
                    {
                        //Get the connection point container
                        organizacionPuntosConexion = (IConnectionPointContainer)m_IOPCServer;
                    }
                    catch
                    {
                        organizacionPuntosConexion = null;
                    }

                    //If we asked for an OPC 2.00 server we need to get this specific interfaces
                    if (m_OPCSpecification == Specifications.OPCDA2_00)
                    {
                        //Get the address space browser
                        m_IOPCBrowseServerAddressSpace = (IOPCBrowseServerAddressSpace)m_OPCServer;
                        //Get the properties interface
                        m_IOPCItemProperties = (IOPCItemProperties)m_OPCServer;
                    }
                    else if (m_OPCSpecification == Specifications.OPCDA3_00)
                    {
                        //Get the properties interface
                        m_IOPCItemProperties = (IOPCItemProperties)m_OPCServer;
                        //Get the browser interface
                        m_IOPCBrowse = (IOPCBrowse)m_OPCServer;
                        //Get the IO interface
                        m_IOPCItemIO = (IOPCItemIO)m_OPCServer;
                    }

                    // Shutdown advice is registered before the first status read, so a status
                    // failure leaves the shutdown connection point already advised.
                    AdviseIOPCShutdown();

                    // Fills vendor, version, times, state, group count and bandwidth; a failure
                    // here throws out of Connect after the interfaces have been assigned.
                    this.GetStatus();
                }
                catch (Exception ex)
                {
                    // Rethrowing with "throw ex" resets the stack trace to this line.
                    throw ex;
                }
            }
        }

		/// <summary>
		/// Disconnect from the OPC server
		/// </summary>
        public void Disconnect()
        {
            lock (locker)
            {
                //Close COM interface connection points
                if (m_ShutdownConnectionPoint != null)
                {
                    // A cookie of 0 means Advise was never made or was already undone, so Unadvise
                    // is only called for a live advise.
                    if (m_ShutdownCookie != 0)
                    {
                        //OPC Unadvise server
                        m_ShutdownConnectionPoint.Unadvise(m_ShutdownCookie);
                        m_ShutdownCookie = 0;
                    }
                    // The connection point is released even when no advise was made, because
                    // FindConnectionPoint still returned a reference.
                    Marshal.ReleaseComObject(m_ShutdownConnectionPoint);
                    m_ShutdownConnectionPoint = null;
                }

                //Deactivate interface pointers
                m_IOPCServer = null;
                organizacionPuntosConexion = null;
                m_IOPCCommon = null;
                m_IOPCCommon = null;
                organizacionPuntosConexion = null;
                m_IOPCBrowseServerAddressSpace = null;
                m_IOPCItemProperties = null;
                m_IOPCBrowse = null;
                m_IOPCItemIO = null;
                // The server object is released last, after every interface field that points into
                // it has been cleared.
                if (m_OPCServer != null)
                {
                    Marshal.ReleaseComObject(m_OPCServer);
                    m_OPCServer = null;
                }
            }
        }

		/// <summary>
		/// OPC specification of the server
		/// </summary>
        public Specifications OPCSpecification
        {
            get
            {
                lock (locker)
                {
                    return m_OPCSpecification;
                }
            }
        }

        /// <summary>
        /// Shut down the OPC Client (called from OPC Server)
        /// </summary>
        /// <param name="szReason">The reason of the shutdown</param>
        public void ShutdownRequest(string szReason)
        {
            lock (locker)
            {
                ShutdownRequestEventArgs ev = new ShutdownRequestEventArgs(szReason);

                //Empty the group collection
                int groupCount = Groups.Count;
                // Always removes index 0, because every removal shifts the remaining groups down;
                // the count is captured first for that reason.
                for (int i = 0; i < groupCount; i++)
                {
                    Groups.RemoveAt(0);
                }
                //Close COM interface connection points
                if (m_ShutdownConnectionPoint != null)
                {
                    if (m_ShutdownCookie != 0)
                    {
                        //OPC Unadvise server
                        m_ShutdownConnectionPoint.Unadvise(m_ShutdownCookie);
                        m_ShutdownCookie = 0;
                    }
                    Marshal.ReleaseComObject(m_ShutdownConnectionPoint);
                    m_ShutdownConnectionPoint = null;
                }

                //Deactivate interface pointers
                m_IOPCServer = null;
                m_IOPCItemProperties = null;
                m_IOPCCommon = null;
                m_IOPCBrowse = null;
                m_IOPCBrowseServerAddressSpace = null;

				//Raise the ShutdownRequested event back to the client
                if (ShutdownRequested != null)
                {
                    // The event is raised after the groups and pointers are cleared, so handlers
                    // see a server with no usable interfaces. m_OPCServer itself is not released
                    // here.
                    ShutdownRequested(this, ev);
                }
            }
        }

        /// <summary>
        /// Locale ID to get/set messages from OPC Server
        /// </summary>
        public LCID LocaleID
        {
            get
            {
                lock (locker)
                {
                    if (m_OPCServer != null)
                    {
                        if (m_IOPCCommon != null)
                        {
                            // Returned as an LCID cast of the raw int the server reports.
                            int localeID = 0;
                            try
                            {
                                m_IOPCCommon.GetLocaleID(out localeID);
                            }
                            catch (COMException ex)
                            {
                                throw (new OPCException(ex.ErrorCode, this.Translate(ex.ErrorCode)));
                            }
                            return ((LCID)localeID);
                        }
                        throw (new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCCommon not supported."));
                    }
                    throw (new OPCException(HRESULT.CONNECT_E_NOCONNECTION, "Server not connected."));
                }
            }
            set
            {
                lock (locker)
                {
                    if (m_OPCServer != null)
                    {
                        if (m_IOPCCommon != null)
                        {
                            try
                            {
                                m_IOPCCommon.SetLocaleID((int)value);
                            }
                            catch (COMException ex)
                            {
                                throw (new OPCException(ex.ErrorCode, this.Translate(ex.ErrorCode)));
                            }
                        }
                        else
                        {
                            throw (new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCCommon not supported."));
                        }
                    }
                    else
                    {
                        throw (new OPCException(HRESULT.CONNECT_E_NOCONNECTION, "Server not connected."));
                    }
                }
            }
        }

        /// <summary>
        /// OPC Client name
        /// </summary>
        public String ClientName
        {
            get
            {
                lock (locker)
                {
                    return (m_ClientName);
                }
            }
            set
            {
                lock (locker)
                {
                    if (m_OPCServer != null)
                    {
                        if (m_IOPCCommon != null)
                        {
                            try
                            {
                                m_IOPCCommon.SetClientName(value);
				            }
                            catch (COMException ex)
                            {
                                throw (new OPCException(ex.ErrorCode, this.Translate(ex.ErrorCode)));
                            }
                            // The cached name changes only after the server accepts it, so a
                            // rejected name leaves the previous value in place.
                            m_ClientName = value;
                        }
                        else
                        {
                            throw (new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCCommon not supported."));
                        }
                    }
                    else
                    {
                        throw (new OPCException(HRESULT.CONNECT_E_NOCONNECTION, "Server not connected."));
                    }
                }
            }
        }

        /// <summary>
        ///  List of available Locale IDs to be used with the OPC Server
        /// </summary>
        public LCID[] LocaleIDs
        {
            get
            {
                lock (locker)
                {
                    if (m_OPCServer != null)
                    {
                        if (m_IOPCCommon != null)
                        {
                            IntPtr ptrLocaleIds = IntPtr.Zero;
                            int dwCount;
                            try
                            {
                                m_IOPCCommon.QueryAvailableLocaleIDs(out dwCount, out ptrLocaleIds);
                            }
                            catch (COMException ex)
                            {
                                throw (new OPCException(ex.ErrorCode, this.Translate(ex.ErrorCode)));
                            }

                            // With a count of 0 the pointer is not freed and the getter falls
                            // through to return null instead of an empty array.
                            if (dwCount > 0)
                            {
                                LCID[] pdwLcidId = new LCID[dwCount];
                                for (int i = 0; i < dwCount; i++ )
                                {
                                    // Each locale ID is read as a 4-byte int; for example entry 3
                                    // is at byte offset 12.
                                    pdwLcidId[i] = (LCID)Marshal.ReadInt32(ptrLocaleIds, i * 4);
                                }
                                // The array the server allocated belongs to the caller and is
                                // freed with the COM task allocator once it has been copied.
                                Marshal.FreeCoTaskMem(ptrLocaleIds);
                                return (pdwLcidId);
                            }
                        }
                        else
                        {
                            throw (new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCCommon not supported."));
                        }
                    }
                    else
                    {
                        throw (new OPCException(HRESULT.CONNECT_E_NOCONNECTION, "Server not connected."));
                    }
                    // Reached only when the server lists no locales.
                    return (null);
                }
            }
        }

        /// <summary>
        /// Translate an OPC error in the Locale selected using the IOPCCommon function
        /// </summary>
        /// <param name="hresult">HRESULT Error code</param>
        /// <returns>A message with the description of the error</returns>
        public string Translate(int hresult)
        {
            // Takes no lock, so it can be called from inside the locked members above without
            // depending on the lock being re-entrant.
            if (m_OPCServer != null)
            {
                if (m_IOPCCommon != null)
                {
                    string err_msg;
                    // Asks the server for the message in the current locale; a COM failure here is
                    // not caught.
                    m_IOPCCommon.GetErrorString( hresult, out err_msg);
                    return(err_msg);
                }
                else
                {
                    return ("Interface IOPCCommon not supported.");
                }
            }
            else
            {
                return ("Server not connected.");
            }
        }

        /// <summary>
        /// Reads the status information of the OPC server
        /// </summary>
        private void GetStatus()
        {
            lock (locker)
            {
                if (m_OPCServer != null)
                {
                    if (m_IOPCServer != null)
                    {
                        OPCSERVERSTATUS serverStatus;
                        IntPtr firstStatus;
                        try
                        {
                            m_IOPCServer.GetStatus(out firstStatus);
                        }
                        catch (COMException ex)
                        {
                            throw (new OPCException(ex.ErrorCode, this.Translate(ex.ErrorCode)));
                        }
                        // The status structure is copied into managed memory before the
                        // server-allocated block is freed below.
                        serverStatus = (OPCSERVERSTATUS)Marshal.PtrToStructure(firstStatus, typeof(OPCSERVERSTATUS));
                        m_VendorInfo = serverStatus.szVendorInfo;
                        m_StartTime = OPCUtility.ConvertFromFileTime(serverStatus.ftStartTime);
                        // Composed as major.minor.build, for example 3, 0 and 112 give "3.0.112".
                        m_Version = (Int32)serverStatus.wMajorVersion + "." + (Int32)serverStatus.wMinorVersion + "." + (Int32)serverStatus.wBuildNumber;
                        m_CurrentTime = OPCUtility.ConvertFromFileTime(serverStatus.ftCurrentTime);
                        m_State = (OPCServerState)serverStatus.dwServerState;
                        m_GroupCount = serverStatus.dwGroupCount;
                        m_BandWidth = serverStatus.dwBandWidth;
                        // Only the structure block is freed; the vendor-info string inside it is
                        // not freed here.
                        Marshal.FreeCoTaskMem(firstStatus);
                    }
                    else
                    {
                        throw (new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCServer not supported."));
                    }
                }
                else
                {
                    throw (new OPCException(HRESULT.CONNECT_E_NOCONNECTION, "Server not connected."));
                }
            }
        }

        /// <summary>
        /// Information about the OPC server
        /// </summary>
        public string VendorInfo
        {
            get
            {
                lock (locker)
                {
                    return m_VendorInfo;
                }
            }
        }

        /// <summary>
        /// The state of the OPC server
        /// </summary>
        public OPCServerState State
        {
            get
            {
                lock (locker)
                {
                    return m_State;
                }
            }
        }

		/// <summary>
		/// Version number
		/// </summary>
        public string Version
        {
            get
            {
                lock (locker)
                {
                    return m_Version;
                }
            }
        }

		/// <summary>
		/// Starting time of the OPC process
		/// </summary>
        public DateTime StartTime
        {
            get
            {
                lock (locker)
                {
                    return m_StartTime;
                }
            }
        }

		/// <summary>
		/// Current time of the system
		/// </summary>
        public DateTime CurrentTime
        {
            get
            {
				// Each read makes a round trip to the server to refresh the status; GroupCount and
				// BandWidth below do the same.
				GetStatus();
                return m_CurrentTime;
            }
        }


		/// <summary>
		/// Numero de grupos que hay en el servidor
		/// </summary>
        public int GroupCount
        {
            get
            {
				GetStatus();
                return m_GroupCount;
            }
        }

        /// <summary>
        /// Anchura de banda del servidor. Si el valor es 0, el servidor no proporciona esta información.
        /// </summary>
        public int BandWidth
        {
            get
            {
 				GetStatus();
                return m_BandWidth;
            }
        }

        /// <summary>
        /// Returns the available properties of an item by it's identifier
        /// </summary>
        /// <param name="ItemID">The name of the item</param>
        /// <param name="properties">The available properties of the item at output</param>
        public void GetAvailableProperties(string ItemID, out Property[] properties)
        {
            lock (locker)
            {
                // Stays null when the item has no properties, so callers get null rather than an
                // empty array.
                properties = null;

                if (m_OPCServer != null)
                {
                    if (m_IOPCItemProperties != null)
                    {
                        IntPtr firstProperty = IntPtr.Zero,propertyDescriptions = IntPtr.Zero,propertyIDs = IntPtr.Zero;
                        IntPtr cursor;
                        int property_count = 0;

                        try
                        {
                            m_IOPCItemProperties.QueryAvailableProperties(ItemID,
                                                                          out property_count, out propertyIDs,
                                                                          out propertyDescriptions, out firstProperty);

                            if (property_count > 0)
                            {
                                properties = new Property[property_count];
                            }

                            for (int i = 0; i < property_count; i++)
                            {
                                // Property IDs are packed 4-byte ints; for example the ID of
                                // property 2 is at byte offset 8.
                                properties[i].ID = Marshal.ReadInt32(propertyIDs, (i*4));

                                // The descriptions are an array of string pointers, each the size
                                // of a native pointer.
                                cursor = Marshal.ReadIntPtr(propertyDescriptions, i * IntPtr.Size);

                                // The description strings themselves are not freed; only the
                                // pointer arrays are freed in the finally block.
                                properties[i].Description = Marshal.PtrToStringUni(cursor);
                                // Data types are 2-byte VARTYPE values; for example entry 3 is at
                                // byte offset 6.
                                properties[i].DataType = (VarEnum)Marshal.ReadInt16(firstProperty, (i*2));

                                properties[i].Error = HRESULT.S_OK;
                            }
                        }
                        catch (COMException ex)
                        {
                            throw (new OPCException(ex.ErrorCode, this.Translate(ex.ErrorCode)));
                        }
                        finally
                        {
                            // Runs even when the query throws; the pointers start as IntPtr.Zero,
                            // so freeing them then does nothing.
                            Marshal.FreeCoTaskMem(propertyIDs);
                            Marshal.FreeCoTaskMem(propertyDescriptions);
                            Marshal.FreeCoTaskMem(firstProperty);
                        }
                    }
                    else
                    {
                        throw (new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCItemProperties not supported."));
                    }
                }
                else
                {
                    throw (new OPCException(HRESULT.CONNECT_E_NOCONNECTION, "Server not connected."));
                }
            }
        }

        /// <summary>
        /// Returns the property values for an Item
        /// </summary>
        /// <param name="ItemID">The name of the item</param>
        /// <param name="properties">The property values of the item at output</param>
        public void GetItemProperties(string ItemID, ref Property[] properties)
        {
            lock (locker)
            {
                if (m_OPCServer != null)
                {
                    if (m_IOPCItemProperties != null)
                    {
                        IntPtr firstValue = IntPtr.Zero, firstError = IntPtr.Zero;

                        try
                        {
                            // Fails when properties is null, because the array is read before any
                            // call to the server; the result is written back into the same array.
                            int count = properties.Length;

                            int[] propertyIDs = new int[count];

                            for (int i = 0; i < count; i++)
                            {
                                propertyIDs[i]=properties[i].ID;
                            }
                            
                            m_IOPCItemProperties.GetItemProperties(ItemID, count, propertyIDs, out firstValue, out firstError);

                            for (int i = 0; i < count; i++)
                            {
                                // Per-property HRESULTs are 4-byte values.
                                properties[i].Error = (HRESULT)Marshal.ReadInt32(firstError, i * 4);
								if (properties[i].Error == HRESULT.S_OK) {
									try {
										// Each VARIANT takes 16 bytes in a 32-bit process and 24 in
										// a 64-bit one; for example entry 2 starts at byte offset 32
										// in a 32-bit process. A property with an error keeps its
										// previous Value.
										properties[i].Value = Marshal.GetObjectForNativeVariant(new IntPtr(firstValue.ToInt64() + (i * (8 + 2 * IntPtr.Size))));
										// Cleared only after it is copied into a managed object,
										// so any memory the VARIANT owns is released; VARIANTs of
										// failed properties are not cleared.
										OPCUtility.VariantClear(new IntPtr(firstValue.ToInt64() + (i * (8 + 2 * IntPtr.Size))));
									}
									catch {
										// Thrown from inside the outer try, so the COMException
										// handler below does not catch it; the finally block still
										// frees both arrays.
										throw(new OPCException(HRESULT.OPC_E_BADTYPE, "Impossible to marshal VARIANT."));
									}
								}
                            }
                        }
                        catch (COMException ex)
                        {
                            throw (new OPCException(ex.ErrorCode, this.Translate(ex.ErrorCode)));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(firstError);
                            Marshal.FreeCoTaskMem(firstValue);
                        }
                    }
                    else
                    {
                        throw (new OPCException(HRESULT.E_NOINTERFACE, "Interface IOPCItemProperties not supported."));
                    }
                }
                else
                {
                    throw (new OPCException(HRESULT.CONNECT_E_NOCONNECTION, "Server not connected."));
                }
            }
        }

        #endregion Functions ------------------------------------------------------------
    }
}
