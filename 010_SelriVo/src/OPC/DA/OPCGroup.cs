/*
 * Wraps one OPC DA group on a server reached through COM interop. The constructor only takes a
 * client handle. internalAddGroup creates the group on the server, keeps its COM interfaces and
 * subscribes this object to the server's data callback. From then on the public methods send
 * server handle arrays to the group, copy back one HRESULT per item, and update the cached fields
 * of matching OPCItem objects on success. The On* methods receive the server's callbacks and raise
 * the group's events. internalRemoveGroup undoes the subscription and the group. Most calls lock
 * on the server's shared locker, so COM calls from different groups of one server do not overlap.
 */
namespace SelriVo.OPC.DA
{
    using OpcRcw.Comn;
    using OpcRcw.Da;
    using LorleLor.OPC;
    using LorleLor.OPC.DA;
    using LorleLor.OPC.Exceptions;
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The class implements IOPCDataCallback, so once AdviseIOPCDataCallback has registered it, the
    /// server calls OnDataChange, OnReadComplete, OnWriteComplete and OnCancelComplete. The private
    /// m_ fields cache the group state; the property getters refresh them from the server before
    /// returning.
    /// </summary>
    public class OPCGroup : IOPCDataCallback
    {
        /// <summary>
        /// Created only after AddGroup returns, so it stays null before internalAddGroup. Every
        /// method that updates items through GetByServerHandle or GetByClientHandle relies on the
        /// group having been added first.
        /// </summary>
        public OPCItems Items;
        /// <summary>
        /// Set by internalAddGroup and never cleared in this class. Most public methods treat null
        /// as "not added" and throw CONNECT_E_NOCONNECTION or return early. Its locker object
        /// serializes the COM calls.
        /// </summary>
        private OPCServer m_OPCServer;
        /// <summary>
        /// The group interfaces below are all taken from the one object returned by AddGroup and
        /// cleared by internalRemoveGroup. A null field makes the methods that need it throw
        /// E_NOINTERFACE.
        /// </summary>
        private IOPCGroupStateMgt m_IOPCGroupStateMgt;
        private IOPCItemMgt m_IOPCItemMgt;
        private IOPCSyncIO m_IOPCSyncIO;
        private IOPCSyncIO2 m_IOPCSyncIO2;
        private IConnectionPointContainer m_ConnectionPointContainer;
        private IConnectionPoint m_DataCallbackConnectionPoint;
        private IOPCAsyncIO m_IOPCAsyncIO;
        private IOPCAsyncIO2 m_IOPCAsyncIO2;
        private IOPCAsyncIO3 m_IOPCAsyncIO3;
        private IOPCItemDeadbandMgt m_IOPCItemDeadbandMgt;
        private IOPCItemSamplingMgt m_IOPCItemSamplingMgt;
        /// <summary>
        /// Cookie returned by Advise and needed by Unadvise. Zero means no subscription is active,
        /// which internalRemoveGroup checks before unadvising.
        /// </summary>
        private int m_DataCallbackCookie;
        /// <summary>
        /// Client-side group handle taken from OPCServer.g_handlescounter. It is sent to AddGroup,
        /// and the server hands it back as hGroup in every callback. GetState may overwrite it with
        /// the value the server reports.
        /// </summary>
        internal int m_hClient;
        /// <summary>
        /// Handle the server assigns in AddGroup. RemoveGroup needs it to name this group; it is
        /// reset to zero once removal succeeds.
        /// </summary>
        internal int m_hServer;
        /// <summary>
        /// The defaults below are what AddGroup receives unless the properties were set first.
        /// Setting a property before the group is added only changes the cached value, because
        /// GetState and SetState do nothing while m_OPCServer is null.
        /// </summary>
        private bool m_Active = true;
        private string m_Name = "";
        private int m_TimeBias;
        private float m_PercentDeadband;
        /// <summary>
        /// Requested update rate passed to AddGroup and SetState. Both calls write the server's
        /// revised rate back into this field, so after a set it may differ from the value assigned.
        /// </summary>
        private int m_UpdateRate = 0x3e8;
        private LCID m_LCID = LCID.LANGUAGE_NEUTRAL_SYSDEFAULT;

        /// <summary>
        /// Raised from inside OnDataChange on the thread that delivers the server callback, with
        /// one entry per changed item.
        /// </summary>
        public event DataChangeEventHandler DataChanged;
        /// <summary>
        /// Raised from OnReadComplete after the items named in the callback have been refilled with
        /// the read values.
        /// </summary>
        public event ReadCompleteEventHandler ReadCompleted;
        public event WriteCompleteEventHandler WriteCompleted;
        public event CancelCompleteEventHandler CancelCompleted;

        /// <summary>
        /// Takes the current counter value as this group's client handle, then advances the counter
        /// so the next group gets the next number. For example, counter 5 gives this group 5 and
        /// leaves 6. The server is not contacted until internalAddGroup.
        /// </summary>
        public OPCGroup(string GroupName)
        {
            this.m_Name = GroupName;
            this.m_hClient = OPCServer.g_handlescounter;
            OPCServer.g_handlescounter++;
        }

        /// <summary>
        /// Gives OPCItems and other callers the interface pointers cached for this group, selected
        /// by the Interfaces value. Any value without a case, such as the group state interface,
        /// returns null. A listed case also returns null when that interface was never obtained.
        /// </summary>
        internal object QueryInterface(Interfaces interf)
        {
            switch (interf)
            {
                case Interfaces.IOPCITEMMGT:
                    return this.m_IOPCItemMgt;

                case Interfaces.IOPCSYNCIO:
                    return this.m_IOPCSyncIO;

                case Interfaces.IOPCSYNCIO2:
                    return this.m_IOPCSyncIO2;

                case Interfaces.IOPCASYNCIO:
                    return this.m_IOPCAsyncIO;

                case Interfaces.IOPCASYNCIO2:
                    return this.m_IOPCAsyncIO2;

                case Interfaces.IOPCASYNCIO3:
                    return this.m_IOPCAsyncIO3;

                case Interfaces.IOPCITEMDEADBANDMGT:
                    return this.m_IOPCItemDeadbandMgt;

                case Interfaces.IOPCITEMSAMPLINGMGT:
                    return this.m_IOPCItemSamplingMgt;
            }
            return null;
        }

        /// <summary>
        /// Creates the group on the server with the cached name, active flag, update rate, client
        /// handle, time bias, deadband and locale. It then builds Items, takes every group
        /// interface from the returned object and finally advises the data callback. A COM failure
        /// during AddGroup becomes an OPCException carrying the server's translated message.
        /// </summary>
        internal void internalAddGroup(OPCServer server)
        {
            Guid riid = typeof(IOPCGroupStateMgt).GUID;
            object ppUnk;
            // The server's IOPCServer pointer is cast directly, so a connection that cannot supply
            // it fails here, before anything is allocated.
            IOPCServer iopcServer = (IOPCServer)server.QueryInterface(Interfaces.IOPCSERVER);
            this.m_OPCServer = server;
            // AddGroup takes the time bias and deadband by pointer, so each gets a 4-byte COM task
            // memory block. The finally block frees both whether AddGroup succeeds or throws.
            IntPtr pTimeBias = Marshal.AllocCoTaskMem(4);
            IntPtr pdwPercentDeadband = Marshal.AllocCoTaskMem(4);
            Marshal.WriteInt32(pTimeBias, this.m_TimeBias);
            // The float deadband is passed as its raw IEEE bits read back as an int, not as a
            // converted number. For example, 0.5f is written as 0x3F000000, which the server reads
            // as the float it expects.
            Marshal.WriteInt32(pdwPercentDeadband, BitConverter.ToInt32(BitConverter.GetBytes(this.m_PercentDeadband), 0));
            try
            {
                // The server writes its handle and the revised update rate straight into m_hServer
                // and m_UpdateRate. ppUnk receives the object for the interface named by riid,
                // here IOPCGroupStateMgt.
                iopcServer.AddGroup(this.m_Name, this.m_Active ? 1 : 0, this.m_UpdateRate, this.m_hClient, pTimeBias, pdwPercentDeadband, (int)this.m_LCID, out this.m_hServer, out this.m_UpdateRate, ref riid, out ppUnk);
                // Items is built inside the try, so it exists only when AddGroup returned without
                // a COM error.
                this.Items = new OPCItems(server, this);
            }
            catch (COMException exception)
            {
                // The HRESULT is kept as the exception code, and the server's Translate supplies
                // the text. Every method of this class follows this pattern.
                throw new OPCException(exception.ErrorCode, server.Translate(exception.ErrorCode));
            }
            finally
            {
                Marshal.FreeCoTaskMem(pTimeBias);
                Marshal.FreeCoTaskMem(pdwPercentDeadband);
            }
            // This check runs after the finally has freed the two blocks, so the unmanaged memory
            // is released even on this path.
            if (ppUnk == null)
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCGroupStateMgt not supported");
            }
            // Every group interface is cast from the one object AddGroup returned. The hard casts
            // throw InvalidCastException when the server lacks that interface. Sync IO 2, item
            // deadband and sampling management use 'as', so they stay null on servers without
            // them; their callers check for null, or for a DA 3.00 server in the deadband case.
            this.m_IOPCItemMgt = (IOPCItemMgt)ppUnk;
            this.m_IOPCGroupStateMgt = (IOPCGroupStateMgt)ppUnk;
            this.m_IOPCSyncIO = (IOPCSyncIO)ppUnk;
            this.m_IOPCSyncIO2 = ppUnk as IOPCSyncIO2;
            this.m_IOPCItemDeadbandMgt = ppUnk as IOPCItemDeadbandMgt;
            this.m_IOPCItemSamplingMgt = ppUnk as IOPCItemSamplingMgt;
            this.m_IOPCAsyncIO2 = (IOPCAsyncIO2)ppUnk;
            // The connection point container comes from the same group object, through the state
            // interface. AdviseIOPCDataCallback uses it to find the callback connection point.
            this.m_ConnectionPointContainer = (IConnectionPointContainer)this.m_IOPCGroupStateMgt;
            // Only the local reference is dropped; the fields above keep the group object
            // reachable.
            ppUnk = null;
            // Advising last means callbacks can only arrive once Items and all interface fields
            // are in place.
            this.AdviseIOPCDataCallback();
        }

        /// <summary>
        /// Tears the group down in a fixed order. First it unadvises so no more callbacks arrive,
        /// then it releases the connection point and drops the interface fields, then it releases
        /// the state object, and only then asks the server to remove the group. It relies on
        /// internalAddGroup having set m_OPCServer and m_hServer.
        /// </summary>
        internal void internalRemoveGroup()
        {
            if (this.m_DataCallbackConnectionPoint != null)
            {
                // A zero cookie means Advise never returned one, so Unadvise is skipped. The
                // connection point is still released.
                if (this.m_DataCallbackCookie != 0)
                {
                    this.m_DataCallbackConnectionPoint.Unadvise(this.m_DataCallbackCookie);
                    this.m_DataCallbackCookie = 0;
                }
                Marshal.ReleaseComObject(this.m_DataCallbackConnectionPoint);
                this.m_DataCallbackConnectionPoint = null;
            }
            this.m_ConnectionPointContainer = null;
            this.m_IOPCItemMgt = null;
            this.m_IOPCSyncIO = null;
            this.m_IOPCSyncIO2 = null;
            this.m_IOPCAsyncIO = null;
            this.m_IOPCAsyncIO2 = null;
            this.m_IOPCAsyncIO3 = null;
            this.m_IOPCItemDeadbandMgt = null;
            this.m_IOPCItemSamplingMgt = null;
            if (this.m_IOPCGroupStateMgt != null)
            {
                Marshal.ReleaseComObject(this.m_IOPCGroupStateMgt);
                this.m_IOPCGroupStateMgt = null;
            }
            // The server interface is fetched fresh because this class keeps no IOPCServer field.
            IOPCServer server = (IOPCServer)this.m_OPCServer.QueryInterface(Interfaces.IOPCSERVER);
            try
            {
                // The first argument is the server handle assigned in AddGroup; 1 is passed for
                // the force flag. If this throws, the handles keep their values and the
                // OPCException propagates.
                server.RemoveGroup(this.m_hServer, 1);
            }
            catch (COMException exception)
            {
                throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
            }
            server = null;
            // Zeroing both handles happens only after a successful RemoveGroup.
            this.m_hServer = 0;
            this.m_hClient = 0;
        }

        /// <summary>
        /// Reloads every cached group field from the server under the shared lock. That covers the
        /// update rate, active flag, name, time bias, deadband, locale and both handles. It does
        /// nothing when the group has not been added or its state interface has been released, so
        /// the caller then sees the last cached values.
        /// </summary>
        private void GetState()
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    if (this.m_IOPCGroupStateMgt != null)
                    {
                        int pActive;
                        try
                        {
                            int pLCID;
                            this.m_IOPCGroupStateMgt.GetState(out this.m_UpdateRate, out pActive, out this.m_Name, out this.m_TimeBias, out this.m_PercentDeadband, out pLCID, out this.m_hClient, out this.m_hServer);
                            this.m_LCID = (LCID)pLCID;
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        // Only the exact value 1 counts as active; 0 or any other value the server
                        // returns sets the cache to false.
                        if (pActive == 1)
                        {
                            this.m_Active = true;
                        }
                        else
                        {
                            this.m_Active = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Pushes every cached field to the server in one SetState call. Each value sits in its own
        /// 4-byte block because the interface takes pointers. The server's revised update rate
        /// comes back into m_UpdateRate. COM errors here are not wrapped in OPCException, unlike
        /// the other calls.
        /// </summary>
        private void SetState()
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    if (this.m_IOPCGroupStateMgt != null)
                    {
                        IntPtr pRequestedUpdateRate = Marshal.AllocCoTaskMem(4);
                        IntPtr pActive = Marshal.AllocCoTaskMem(4);
                        IntPtr pTimeBias = Marshal.AllocCoTaskMem(4);
                        IntPtr pdwPercentDeadband = Marshal.AllocCoTaskMem(4);
                        IntPtr pLCID = Marshal.AllocCoTaskMem(4);
                        IntPtr phClientGroup = Marshal.AllocCoTaskMem(4);
                        Marshal.WriteInt32(pRequestedUpdateRate, this.m_UpdateRate);
                        Marshal.WriteInt32(pActive, this.m_Active ? 1 : 0);
                        Marshal.WriteInt32(pTimeBias, this.m_TimeBias);
                        Marshal.WriteInt32(pLCID, (int)this.m_LCID);
                        Marshal.WriteInt32(phClientGroup, this.m_hClient);
                        // The deadband is sent as raw float bits, the same way internalAddGroup
                        // sends it.
                        Marshal.WriteInt32(pdwPercentDeadband, BitConverter.ToInt32(BitConverter.GetBytes(this.m_PercentDeadband), 0));
                        this.m_IOPCGroupStateMgt.SetState(pRequestedUpdateRate, out this.m_UpdateRate, pActive, pTimeBias, pdwPercentDeadband, pLCID, phClientGroup);
                        Marshal.FreeCoTaskMem(pRequestedUpdateRate);
                        Marshal.FreeCoTaskMem(pActive);
                        Marshal.FreeCoTaskMem(pTimeBias);
                        Marshal.FreeCoTaskMem(pdwPercentDeadband);
                        Marshal.FreeCoTaskMem(pLCID);
                        Marshal.FreeCoTaskMem(phClientGroup);
                    }
                }
            }
        }

        /// <summary>
        /// Removes the given items from the server group and writes one HRESULT per handle into
        /// errors. The caller must size errors to at least serverhandles.Length. When the group was
        /// never added, it returns without calling the server and leaves errors untouched.
        /// </summary>
        public void RemoveItems(int[] serverhandles, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    if (this.m_IOPCItemMgt != null)
                    {
                        try
                        {
                            // The server allocates ppErrors as one 32-bit HRESULT per handle, in
                            // the same order as serverhandles.
                            this.m_IOPCItemMgt.RemoveItems(serverhandles.Length, serverhandles, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                // Entry i sits at byte offset i * 4. For example, the third
                                // handle's result is read at offset 8. A zero value is S_OK.
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                                if (errors[i] == 0)
                                {
                                    OPCItem byServerHandle = this.Items.GetByServerHandle(serverhandles[i]);
                                    if (byServerHandle != null)
                                    {
                                        byServerHandle.m_Active = this.Active;
                                    }
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            // ppErrors starts as IntPtr.Zero, and freeing a zero pointer does
                            // nothing, so this is harmless when the call threw before setting it.
                            Marshal.FreeCoTaskMem(ppErrors);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCItemMgt not supported.");
                    }
                }
            }
        }

        /// <summary>
        /// Activates or deactivates the listed items on the server. For each handle the server
        /// accepted, it copies the new flag into the matching OPCItem's m_Active. Items the server
        /// rejected keep their cached flag, and their errors entry holds the reason.
        /// </summary>
        public void SetActive(int[] serverhandles, bool Active, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    if (this.m_IOPCItemMgt != null)
                    {
                        try
                        {
                            // The bool is sent as 1 or 0. Per-item results come back in ppErrors,
                            // in handle order.
                            this.m_IOPCItemMgt.SetActiveState(serverhandles.Length, serverhandles, Active ? 1 : 0, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                                if (errors[i] == 0)
                                {
                                    OPCItem byServerHandle = this.Items.GetByServerHandle(serverhandles[i]);
                                    if (byServerHandle != null)
                                    {
                                        byServerHandle.m_Active = Active;
                                    }
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCItemMgt not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Assigns new client handles to items, pairing serverhandles[i] with clienthandles[i], so
        /// both arrays must be the same length. On success the OPCItem's m_hClient is updated.
        /// Later callback lookups through GetByClientHandle then find the item under its new
        /// handle.
        /// </summary>
        public void SetClientHandles(int[] serverhandles, int[] clienthandles, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    if (this.m_IOPCItemMgt != null)
                    {
                        try
                        {
                            this.m_IOPCItemMgt.SetClientHandles(serverhandles.Length, serverhandles, clienthandles, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                                if (errors[i] == 0)
                                {
                                    OPCItem byServerHandle = this.Items.GetByServerHandle(serverhandles[i]);
                                    if (byServerHandle != null)
                                    {
                                        byServerHandle.m_hClient = clienthandles[i];
                                    }
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCItemMgt not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Asks the server to deliver each item in a new canonical type. For example, VarEnum.VT_R8
        /// is sent as the 16-bit value 5. Successful items record the requested type in
        /// m_RequestedDataType.
        /// </summary>
        public void SetDataType(int[] serverhandles, VarEnum[] requesteddatatype, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    if (this.m_IOPCItemMgt != null)
                    {
                        try
                        {
                            // The conversion to short happens inside the try, so a
                            // requesteddatatype array shorter than serverhandles throws
                            // IndexOutOfRangeException before the server is called.
                            short[] pvtRequestedDatatypes = new short[serverhandles.Length];
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                pvtRequestedDatatypes[i] = (short)requesteddatatype[i];
                            }
                            this.m_IOPCItemMgt.SetDatatypes(serverhandles.Length, serverhandles, pvtRequestedDatatypes, out ppErrors);
                            for (int j = 0; j < serverhandles.Length; j++)
                            {
                                errors[j] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, j * 4);
                                if (errors[j] == 0)
                                {
                                    OPCItem byServerHandle = this.Items.GetByServerHandle(serverhandles[j]);
                                    if (byServerHandle != null)
                                    {
                                        // The value stored is the one sent, read back from the
                                        // short array, so the item's cache matches exactly what
                                        // the server accepted.
                                        byServerHandle.m_RequestedDataType = (VarEnum)pvtRequestedDatatypes[j];
                                    }
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCItemMgt not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Reads the items synchronously from the given source and fills the matching OPCItem
        /// objects with value, quality and timestamp. Items are found by the client handle the
        /// server returns in each OPCITEMSTATE, not by position. A successful read whose client
        /// handle matches no item is reported as OPC_E_INVALIDITEMID.
        /// </summary>
        public void ReadSync(OPCDATASOURCE source, int[] serverhandles, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    IntPtr ppItemValues = IntPtr.Zero;
                    if (this.m_IOPCSyncIO2 != null)
                    {
                        try
                        {
                            // The server returns an array of OPCITEMSTATE structures in
                            // ppItemValues and one HRESULT per handle in ppErrors, both in the
                            // order of serverhandles.
                            this.m_IOPCSyncIO2.Read(source, serverhandles.Length, serverhandles, out ppItemValues, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                                if (errors[i] == 0)
                                {
                                    // Structure i is found by pointer arithmetic: the base plus i
                                    // times the marshalled size of OPCITEMSTATE. The cast through
                                    // long keeps the addition valid for 64-bit pointers.
                                    OPCITEMSTATE opcitemstate = (OPCITEMSTATE)Marshal.PtrToStructure((IntPtr)((long)ppItemValues + (Marshal.SizeOf(typeof(OPCITEMSTATE)) * i)), typeof(OPCITEMSTATE));
                                    OPCItem byClientHandle = this.Items.GetByClientHandle(opcitemstate.hClient);
                                    if (byClientHandle != null)
                                    {
                                        byClientHandle.internalFill(opcitemstate.vDataValue, opcitemstate.wQuality, OPCUtility.ConvertFromFileTime(opcitemstate.ftTimeStamp));
                                    }
                                    else
                                    {
                                        errors[i] = LorleLor.OPC.Exceptions.HRESULT.OPC_E_INVALIDITEMID;
                                    }
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                            // Only the outer OPCITEMSTATE array block is freed here; the values
                            // were already copied into the items by internalFill.
                            Marshal.FreeCoTaskMem(ppItemValues);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCSyncIO2 not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Same synchronous read, but the server handles are taken from the items, and the results
        /// are written back to items[j] by position without a client handle lookup. Items with a
        /// failed read keep their old values, and errors[j] holds the reason.
        /// </summary>
        public void ReadSync(OPCDATASOURCE source, OPCItem[] items, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    IntPtr ppItemValues = IntPtr.Zero;
                    if (this.m_IOPCSyncIO2 != null)
                    {
                        int[] sHandles = new int[items.Length];
                        for (int i = 0; i < items.Length; i++)
                        {
                            sHandles[i] = items[i].ServerHandle;
                        }
                        try
                        {
                            this.m_IOPCSyncIO2.Read(source, items.Length, sHandles, out ppItemValues, out ppErrors);
                            for (int j = 0; j < items.Length; j++)
                            {
                                errors[j] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, j * 4);
                                if (errors[j] == 0)
                                {
                                    OPCITEMSTATE opcitemstate = (OPCITEMSTATE)Marshal.PtrToStructure((IntPtr)((long)ppItemValues + (Marshal.SizeOf(typeof(OPCITEMSTATE)) * j)), typeof(OPCITEMSTATE));
                                    items[j].internalFill(opcitemstate.vDataValue, opcitemstate.wQuality, OPCUtility.ConvertFromFileTime(opcitemstate.ftTimeStamp));
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                            Marshal.FreeCoTaskMem(ppItemValues);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCSyncIO2 not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Gathers the items' server handles under the lock, releases it, then calls the
        /// handle-based WriteSync, which takes the lock again. When the group was never added, it
        /// returns S_OK without writing. A COMException from the inner call becomes S_FALSE; an
        /// OPCException passes through to the caller.
        /// </summary>
        public LorleLor.OPC.Exceptions.HRESULT WriteSync(OPCItem[] items, object[] values, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer == null)
            {
                return LorleLor.OPC.Exceptions.HRESULT.S_OK;
            }
            int[] serverhandles = new int[items.Length];
            lock (this.m_OPCServer.locker)
            {
                for (int i = 0; i < items.Length; i++)
                {
                    serverhandles[i] = items[i].ServerHandle;
                }
            }
            try
            {
                this.WriteSync(serverhandles, values, ref errors);
                return LorleLor.OPC.Exceptions.HRESULT.S_OK;
            }
            catch (COMException)
            {
                return LorleLor.OPC.Exceptions.HRESULT.S_FALSE;
            }
        }

        /// <summary>
        /// Writes values[i] to the item with serverhandles[i] and waits for the server. Only the
        /// per-item HRESULTs come back; no OPCItem cache is updated, so a later read is needed to
        /// see the stored values.
        /// </summary>
        public void WriteSync(int[] serverhandles, object[] values, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    IntPtr zero = IntPtr.Zero;
                    if (this.m_IOPCSyncIO2 != null)
                    {
                        try
                        {
                            // The write goes through the plain sync IO interface, which is always
                            // obtained by internalAddGroup.
                            this.m_IOPCSyncIO.Write(serverhandles.Length, serverhandles, values, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                            Marshal.FreeCoTaskMem(zero);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCSyncIO2 not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Collects server handles from the items and forwards them to the handle-based ReadAsync.
        /// When the group was never added, it returns with CancelID 0 and no exception, while the
        /// handle overload throws in that case.
        /// </summary>
        public void ReadAsync(OPCItem[] items, int transactionID, out int CancelID, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            CancelID = 0;
            if (this.m_OPCServer != null)
            {
                int[] serverhandles;
                lock (this.m_OPCServer.locker)
                {
                    serverhandles = new int[items.Length];
                    for (int i = 0; i < items.Length; i++)
                    {
                        serverhandles[i] = items[i].ServerHandle;
                    }
                }
                this.ReadAsync(serverhandles, transactionID, out CancelID, ref errors);
            }
        }

        /// <summary>
        /// Starts an asynchronous read and returns at once. errors only tells whether each handle
        /// was accepted. The values arrive later through OnReadComplete, tagged with transactionID.
        /// The returned CancelID can be passed to Cancel while the read is pending.
        /// </summary>
        public void ReadAsync(int[] serverhandles, int transactionID, out int CancelID, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    if (this.m_IOPCAsyncIO2 != null)
                    {
                        try
                        {
                            this.m_IOPCAsyncIO2.Read(serverhandles.Length, serverhandles, transactionID, out CancelID, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCAsyncIO2 not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Collects server handles from the items and forwards to the handle-based WriteAsync. As
        /// with ReadAsync, CancelID is 0 and nothing is thrown when the group was never added.
        /// </summary>
        public void WriteAsync(OPCItem[] items, object[] values, int transactionID, out int CancelID, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            CancelID = 0;
            if (this.m_OPCServer != null)
            {
                int[] serverhandles;
                lock (this.m_OPCServer.locker)
                {
                    serverhandles = new int[items.Length];
                    for (int i = 0; i < items.Length; i++)
                    {
                        serverhandles[i] = items[i].ServerHandle;
                    }
                }
                this.WriteAsync(serverhandles, values, transactionID, out CancelID, ref errors);
            }
        }

        /// <summary>
        /// Starts an asynchronous write of values[i] to serverhandles[i]. The immediate errors
        /// cover only acceptance of each item. The per-item write results come later through
        /// OnWriteComplete with the same transactionID.
        /// </summary>
        public void WriteAsync(int[] serverhandles, object[] values, int transactionID, out int CancelID, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    IntPtr ppErrors = IntPtr.Zero;
                    if (this.m_IOPCAsyncIO2 != null)
                    {
                        try
                        {
                            this.m_IOPCAsyncIO2.Write(serverhandles.Length, serverhandles, values, transactionID, out CancelID, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCSyncIO2 not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Asks the server to resend the current values of the group's items from the given source.
        /// The results come through the data callback, so OnDataChange raises DataChanged with this
        /// transactionID. CancelID identifies the pending refresh for Cancel.
        /// </summary>
        public void Refresh(OPCDATASOURCE source, int transactionID, out int CancelID)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    if (this.m_IOPCAsyncIO2 != null)
                    {
                        try
                        {
                            this.m_IOPCAsyncIO2.Refresh2(source, transactionID, out CancelID);
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCAsyncIO2 not supported.");
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Cancels a pending asynchronous read, write or refresh by the CancelID that call
        /// returned. The server confirms through OnCancelComplete. A successful call leaves through
        /// the return inside the try; every other path ends in one of the two throws.
        /// </summary>
        public void Cancel(int CancelID)
        {
            if (this.m_OPCServer != null)
            {
                lock (this.m_OPCServer.locker)
                {
                    if (this.m_IOPCAsyncIO2 != null)
                    {
                        try
                        {
                            this.m_IOPCAsyncIO2.Cancel2(CancelID);
                            return;
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                    }
                    throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Interface IOPCAsyncIO2 not supported.");
                }
            }
            throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
        }

        /// <summary>
        /// Looks up the connection point for IOPCDataCallback and registers this object on it. If
        /// no connection point comes back, there is no cookie and none of the On* callbacks or
        /// group events will fire. The cookie and connection point stay in fields so
        /// internalRemoveGroup can undo the registration.
        /// </summary>
        private void AdviseIOPCDataCallback()
        {
            Guid riid = typeof(IOPCDataCallback).GUID;
            this.m_ConnectionPointContainer.FindConnectionPoint(ref riid, out this.m_DataCallbackConnectionPoint);
            if (this.m_DataCallbackConnectionPoint != null)
            {
                this.m_DataCallbackConnectionPoint.Advise(this, out this.m_DataCallbackCookie);
            }
        }

        /// <summary>
        /// Called by the server when item values change or a Refresh completes. It copies the
        /// parallel arrays into a new DataChangeEventArgs, converting each FILETIME with
        /// OPCUtility.ConvertFromFileTime. It then raises DataChanged, or does nothing when there
        /// are no subscribers or the group was never added. pErrors is not copied, and the OPCItem
        /// objects are not updated here.
        /// </summary>
        public void OnDataChange(int dwTransid, int hGroup, int hrMasterquality, int hrMastererror, int dwCount, int[] phClientItems, object[] pvValues, short[] pwQualities, OpcRcw.Da.FILETIME[] pftTimeStamps, int[] pErrors)
        {
            if ((this.DataChanged != null) && (this.m_OPCServer != null))
            {
                DataChangeEventArgs args = new DataChangeEventArgs();
                // The master quality HRESULT is narrowed to short, so only its low 16 bits reach
                // the event arguments.
                args.masterQuality = (short)hrMasterquality;
                args.masterError = (LorleLor.OPC.Exceptions.HRESULT)hrMastererror;
                args.groupHandleClient = hGroup;
                args.transactionID = dwTransid;
                args.DataValues = new object[dwCount];
                args.Qualities = new short[dwCount];
                args.Timestamps = new DateTime[dwCount];
                args.ClientHandles = new int[dwCount];
                args.Count = dwCount;
                for (int i = 0; i < dwCount; i++)
                {
                    args.ClientHandles[i] = phClientItems[i];
                    args.DataValues[i] = pvValues[i];
                    args.Qualities[i] = pwQualities[i];
                    args.Timestamps[i] = OPCUtility.ConvertFromFileTime(pftTimeStamps[i]);
                }
                this.DataChanged(this, args);
            }
        }

        /// <summary>
        /// Raises DataChanged with arguments that were already built and passed in as an object.
        /// The subscriber list is checked again because it may have changed since the arguments
        /// were prepared.
        /// </summary>
        private void OnDataChangedThread(object o)
        {
            DataChangeEventArgs args = (DataChangeEventArgs)o;
            if (this.DataChanged != null)
            {
                this.DataChanged(this, args);
            }
        }

        /// <summary>
        /// Called by the server when an asynchronous read finishes. For each returned client handle
        /// it finds the OPCItem in Items and fills it with value, quality and timestamp, then
        /// raises ReadCompleted with those items. The items are updated even when nobody subscribes
        /// to ReadCompleted.
        /// </summary>
        public void OnReadComplete(int dwTransid, int hGroup, int hrMasterquality, int hrMastererror, int dwCount, int[] phClientItems, object[] pvValues, short[] pwQualities, OpcRcw.Da.FILETIME[] pftTimeStamps, int[] pErrors)
        {
            ReadCompleteEventArgs args = new ReadCompleteEventArgs();
            args.masterQuality = (short)hrMasterquality;
            args.masterError = (LorleLor.OPC.Exceptions.HRESULT)hrMastererror;
            args.groupHandleClient = hGroup;
            args.transactionID = dwTransid;
            args.items = new OPCItem[dwCount];
            for (int i = 0; i < dwCount; i++)
            {
                args.items[i] = this.Items.GetByClientHandle(phClientItems[i]);
                ((OPCItem)args.items[i]).internalFill(pvValues[i], pwQualities[i], OPCUtility.ConvertFromFileTime(pftTimeStamps[i]));
            }
            if (this.ReadCompleted != null)
            {
                this.ReadCompleted(this, args);
            }
        }

        /// <summary>
        /// Called by the server after Cancel took effect. It passes the transaction ID and group
        /// handle on through CancelCompleted, if anyone subscribes.
        /// </summary>
        public void OnCancelComplete(int dwTransid, int hGroup)
        {
            CancelCompleteEventArgs args = new CancelCompleteEventArgs(dwTransid, hGroup);
            if (this.CancelCompleted != null)
            {
                this.CancelCompleted(this, args);
            }
        }

        /// <summary>
        /// Called by the server when an asynchronous write finishes. Each item becomes one
        /// OPCWriteResults entry holding its HRESULT and client handle, in callback order, and the
        /// batch is raised through WriteCompleted.
        /// </summary>
        public void OnWriteComplete(int dwTransid, int hGroup, int hrMastererr, int dwCount, int[] pClienthandles, int[] pErrors)
        {
            WriteCompleteEventArgs args = new WriteCompleteEventArgs();
            args.masterError = (LorleLor.OPC.Exceptions.HRESULT)hrMastererr;
            args.groupHandleClient = hGroup;
            args.transactionID = dwTransid;
            args.result = new OPCWriteResults[dwCount];
            for (int i = 0; i < dwCount; i++)
            {
                // The OPCWriteResults elements are set in place inside the new array, which only
                // works if OPCWriteResults is a value type.
                args.result[i].Error = (LorleLor.OPC.Exceptions.HRESULT)pErrors[i];
                args.result[i].ClientHandle = pClienthandles[i];
                args.item = this.Items.GetByClientHandle(pClienthandles[i]);
            }
            if (this.WriteCompleted != null)
            {
                this.WriteCompleted(this, args);
            }
        }

        /// <summary>
        /// Sets per-item deadbands, only for servers that report the DA 3.00 specification. For
        /// other servers it sets every errors entry to E_NOINTERFACE and throws nothing. On success
        /// each item's m_PercentDeadband takes the requested value. This method takes no lock,
        /// unlike the item management methods.
        /// </summary>
        public void SetItemPercentDeadband(int[] serverhandles, float[] percentdeadbands, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                IntPtr ppErrors = IntPtr.Zero;
                if (this.m_OPCServer.OPCSpecification == OPCServer.Specifications.OPCDA3_00)
                {
                    if (this.m_IOPCItemMgt != null)
                    {
                        try
                        {
                            this.m_IOPCItemDeadbandMgt.SetItemDeadband(serverhandles.Length, serverhandles, percentdeadbands, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                                if (errors[i] == 0)
                                {
                                    OPCItem byServerHandle = this.Items.GetByServerHandle(serverhandles[i]);
                                    if (byServerHandle != null)
                                    {
                                        byServerHandle.m_PercentDeadband = percentdeadbands[i];
                                    }
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Required Interface IOPCItemDeadbandMgt not supported.");
                    }
                }
                else
                {
                    for (int j = 0; j < serverhandles.Length; j++)
                    {
                        errors[j] = LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE;
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Reads per-item deadbands from a DA 3.00 server into percentdeadbands and errors, and
        /// updates each matching OPCItem's cache. For other servers it reports the group's cached
        /// deadband for every handle with E_NOINTERFACE. That cached value is not refreshed through
        /// GetState first.
        /// </summary>
        public void GetItemPercentDeadband(int[] serverhandles, ref float[] percentdeadbands, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                IntPtr ppErrors = IntPtr.Zero;
                IntPtr ppPercentDeadband = IntPtr.Zero;
                if (this.m_OPCServer.OPCSpecification == OPCServer.Specifications.OPCDA3_00)
                {
                    if (this.m_IOPCItemMgt != null)
                    {
                        try
                        {
                            this.m_IOPCItemDeadbandMgt.GetItemDeadband(serverhandles.Length, serverhandles, out ppPercentDeadband, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                                if (errors[i] == 0)
                                {
                                    OPCItem byServerHandle = this.Items.GetByServerHandle(serverhandles[i]);
                                    // The server returns floats; each is read as a raw 32-bit int
                                    // at offset i * 4 and turned back into a float from the same
                                    // bytes. For example, bits 0x41200000 become 10.0f.
                                    byte[] bytes = BitConverter.GetBytes(Marshal.ReadInt32((IntPtr)((long)ppPercentDeadband + (i * 4))));
                                    percentdeadbands[i] = BitConverter.ToSingle(bytes, 0);
                                    if (byServerHandle != null)
                                    {
                                        byServerHandle.m_PercentDeadband = percentdeadbands[i];
                                    }
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppErrors);
                            Marshal.FreeCoTaskMem(ppPercentDeadband);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Required Interface IOPCItemDeadbandMgt not supported.");
                    }
                }
                else
                {
                    for (int j = 0; j < serverhandles.Length; j++)
                    {
                        percentdeadbands[j] = this.m_PercentDeadband;
                        errors[j] = LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE;
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Sets per-item sampling rates on a DA 3.00 server and returns the rate the server
        /// actually chose for each item. For other servers every errors entry becomes
        /// E_NOINTERFACE, and revisedsamplingrates is left unchanged.
        /// </summary>
        public void SetItemSamplingRate(int[] serverhandles, int[] samplingrates, ref int[] revisedsamplingrates, ref LorleLor.OPC.Exceptions.HRESULT[] errors)
        {
            if (this.m_OPCServer != null)
            {
                IntPtr ppErrors = IntPtr.Zero;
                IntPtr ppRevisedSamplingRate = IntPtr.Zero;
                if (this.m_OPCServer.OPCSpecification == OPCServer.Specifications.OPCDA3_00)
                {
                    if (this.m_IOPCItemSamplingMgt != null)
                    {
                        try
                        {
                            this.m_IOPCItemSamplingMgt.SetItemSamplingRate(serverhandles.Length, serverhandles, samplingrates, out ppRevisedSamplingRate, out ppErrors);
                            for (int i = 0; i < serverhandles.Length; i++)
                            {
                                errors[i] = (LorleLor.OPC.Exceptions.HRESULT)Marshal.ReadInt32(ppErrors, i * 4);
                                // The revised rate is copied for every handle, even ones that
                                // failed. Only successful entries update the item's
                                // m_SamplingRate, and they store the revised rate rather than the
                                // requested one.
                                revisedsamplingrates[i] = Marshal.ReadInt32(ppRevisedSamplingRate, i * 4);
                                if (errors[i] == 0)
                                {
                                    OPCItem byServerHandle = this.Items.GetByServerHandle(serverhandles[i]);
                                    if (byServerHandle != null)
                                    {
                                        byServerHandle.m_SamplingRate = revisedsamplingrates[i];
                                    }
                                }
                            }
                        }
                        catch (COMException exception)
                        {
                            throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                        }
                        finally
                        {
                            Marshal.FreeCoTaskMem(ppRevisedSamplingRate);
                            Marshal.FreeCoTaskMem(ppErrors);
                        }
                    }
                    else
                    {
                        throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE, "Required Interface IOPCItemSamplingMgt not supported.");
                    }
                }
                else
                {
                    for (int j = 0; j < serverhandles.Length; j++)
                    {
                        errors[j] = LorleLor.OPC.Exceptions.HRESULT.E_NOINTERFACE;
                    }
                }
            }
            else
            {
                throw new OPCException(LorleLor.OPC.Exceptions.HRESULT.CONNECT_E_NOCONNECTION, "Server not connected.");
            }
        }

        /// <summary>
        /// Each read of this property, like the other group property getters, calls GetState first.
        /// That costs a COM round trip once the group is added.
        /// </summary>
        public int ClientHandle
        {
            get
            {
                this.GetState();
                return this.m_hClient;
            }
        }

        public int ServerHandle
        {
            get
            {
                this.GetState();
                return this.m_hServer;
            }
        }

        /// <summary>
        /// The setter caches the value and pushes the whole group state with SetState. Reading the
        /// property afterwards returns the server's revised rate, which may differ from the value
        /// set.
        /// </summary>
        public int UpdateRate
        {
            get
            {
                this.GetState();
                return this.m_UpdateRate;
            }
            set
            {
                this.m_UpdateRate = value;
                this.SetState();
            }
        }

        /// <summary>
        /// The deadband applies to the whole group; the per-item deadbands are managed by
        /// SetItemPercentDeadband.
        /// </summary>
        public float PercentDeadBand
        {
            get
            {
                this.GetState();
                return this.m_PercentDeadband;
            }
            set
            {
                this.m_PercentDeadband = value;
                this.SetState();
            }
        }

        /// <summary>
        /// Before the group is added, setting this only changes the flag that internalAddGroup
        /// sends. Afterwards it activates or deactivates the whole group through SetState.
        /// </summary>
        public bool Active
        {
            get
            {
                this.GetState();
                return this.m_Active;
            }
            set
            {
                this.m_Active = value;
                this.SetState();
            }
        }

        /// <summary>
        /// The getter returns the name the server reports through GetState. Before the group is
        /// added, it returns the name given to the constructor or set since.
        /// </summary>
        public string Name
        {
            get
            {
                this.GetState();
                return this.m_Name;
            }
            // The name is cached first and sent to the server, then the whole state is sent.
            set
            {
                this.m_Name = value;
                // Before the group is added, only the cached name changes, and internalAddGroup
                // sends it to the server later.
                if (this.m_OPCServer != null)
                {
                    lock (this.m_OPCServer.locker)
                    {
                        if (this.m_IOPCGroupStateMgt != null)
                        {
                            try
                            {
                                this.m_IOPCGroupStateMgt.SetName(value);
                            }
                            catch (COMException exception)
                            {
                                throw new OPCException(exception.ErrorCode, this.m_OPCServer.Translate(exception.ErrorCode));
                            }
                        }
                    }
                }
                this.SetState();
            }
        }
    }
}
