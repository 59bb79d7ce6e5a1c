// Stand-in for the OPC Data Access COM interop declarations (OpcRcw.Da), outside code that can't be had here.
// Written from the calls in 010_SelriVo/src/OPC/DA: only the members, fields and values those files use.
// COM can't run on this machine; a real server needs the full interface layouts of the OPC specification.
using System;
using System.Runtime.InteropServices;

namespace OpcRcw.Da
{
    public enum OPCDATASOURCE { OPC_DS_CACHE = 1, OPC_DS_DEVICE }

    public enum OPCEUTYPE { OPC_NOENUM, OPC_ANALOG, OPC_ENUMERATED }

    [StructLayout(LayoutKind.Sequential)]
    public struct FILETIME { public int dwLowDateTime; public int dwHighDateTime; }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct OPCSERVERSTATUS
    {
        public FILETIME ftStartTime;
        public FILETIME ftCurrentTime;
        public FILETIME ftLastUpdateTime;
        public int dwServerState;
        public int dwGroupCount;
        public int dwBandWidth;
        public short wMajorVersion;
        public short wMinorVersion;
        public short wBuildNumber;
        public short wReserved;
        [MarshalAs(UnmanagedType.LPWStr)] public string szVendorInfo;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct OPCITEMSTATE
    {
        public int hClient;
        public FILETIME ftTimeStamp;
        public short wQuality;
        public short wReserved;
        [MarshalAs(UnmanagedType.Struct)] public object vDataValue;
    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct OPCITEMDEF
    {
        [MarshalAs(UnmanagedType.LPWStr)] public string szAccessPath;
        [MarshalAs(UnmanagedType.LPWStr)] public string szItemID;
        public int bActive;
        public int hClient;
        public int dwBlobSize;
        public IntPtr pBlob;
        public short vtRequestedDataType;
        public short wReserved;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct OPCITEMRESULT
    {
        public int hServer;
        public short vtCanonicalDataType;
        public short wReserved;
        public int dwAccessRights;
        public int dwBlobSize;
        public IntPtr pBlob;
    }

    /// <summary>One entry of IEnumOPCItemAttributes.Next, read by SelriVo.OPC.DA.OpcEnumItemAttributes.</summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct OPCITEMATTRIBUTES
    {
        [MarshalAs(UnmanagedType.LPWStr)] public string szAccessPath;
        [MarshalAs(UnmanagedType.LPWStr)] public string szItemID;
        public int bActive;
        public int hClient;
        public int hServer;
        public int dwAccessRights;
        public int dwBlobSize;
        public IntPtr pBlob;
        public short vtRequestedDataType;
        public short vtCanonicalDataType;
        public OPCEUTYPE dwEUType;
        [MarshalAs(UnmanagedType.Struct)] public object vEUInfo;
    }

    [ComImport, Guid("39C13A4D-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCServer
    {
        void AddGroup([MarshalAs(UnmanagedType.LPWStr)] string szName, int bActive, int dwRequestedUpdateRate, int hClientGroup,
            IntPtr pTimeBias, IntPtr pPercentDeadband, int dwLCID, out int phServerGroup, out int pRevisedUpdateRate,
            ref Guid riid, [MarshalAs(UnmanagedType.IUnknown)] out object ppUnk);
        void GetStatus(out IntPtr ppServerStatus);
        void RemoveGroup(int hServerGroup, int bForce);
    }

    [ComImport, Guid("39C13A4F-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCBrowseServerAddressSpace { }

    [ComImport, Guid("39C13A72-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCItemProperties
    {
        void QueryAvailableProperties([MarshalAs(UnmanagedType.LPWStr)] string szItemID, out int pdwCount,
            out IntPtr ppPropertyIDs, out IntPtr ppDescriptions, out IntPtr ppvtDataTypes);
        void GetItemProperties([MarshalAs(UnmanagedType.LPWStr)] string szItemID, int dwCount,
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 1)] int[] pdwPropertyIDs, out IntPtr ppvData, out IntPtr ppErrors);
    }

    [ComImport, Guid("39227004-A18F-4B57-8B0A-5235670F4468"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCBrowse { }

    [ComImport, Guid("85C0B427-2893-4CBC-BD78-E5FC5146F08F"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCItemIO { }

    [ComImport, Guid("39C13A50-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCGroupStateMgt
    {
        void GetState(out int pUpdateRate, out int pActive, [MarshalAs(UnmanagedType.LPWStr)] out string ppName, out int pTimeBias,
            out float pPercentDeadband, out int pLCID, out int phClientGroup, out int phServerGroup);
        void SetState(IntPtr pRequestedUpdateRate, out int pRevisedUpdateRate, IntPtr pActive, IntPtr pTimeBias,
            IntPtr pPercentDeadband, IntPtr pLCID, IntPtr phClientGroup);
        void SetName([MarshalAs(UnmanagedType.LPWStr)] string szName);
    }

    [ComImport, Guid("39C13A54-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCItemMgt
    {
        void AddItems(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] OPCITEMDEF[] pItemArray, out IntPtr ppAddResults, out IntPtr ppErrors);
        void ValidateItems(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] OPCITEMDEF[] pItemArray, int bBlobUpdate, out IntPtr ppValidationResults, out IntPtr ppErrors);
        void RemoveItems(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, out IntPtr ppErrors);
        void SetActiveState(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, int bActive, out IntPtr ppErrors);
        void SetClientHandles(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phClient, out IntPtr ppErrors);
        void SetDatatypes(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] short[] pRequestedDatatypes, out IntPtr ppErrors);
        void CreateEnumerator(ref Guid riid, [MarshalAs(UnmanagedType.IUnknown)] out object ppUnk);
    }

    [ComImport, Guid("39C13A55-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IEnumOPCItemAttributes
    {
        void Next(int celt, out IntPtr ppItemArray, out int pceltFetched);
        void Reset();
    }

    [ComImport, Guid("39C13A52-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCSyncIO
    {
        void Write(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] object[] pItemValues, out IntPtr ppErrors);
    }

    [ComImport, Guid("730F5F0F-55B1-4C81-9E18-FF8A0904E1FA"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCSyncIO2
    {
        void Read(OPCDATASOURCE dwSource, int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 1)] int[] phServer, out IntPtr ppItemValues, out IntPtr ppErrors);
    }

    [ComImport, Guid("39C13A53-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCAsyncIO { }

    [ComImport, Guid("39C13A71-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCAsyncIO2
    {
        void Read(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, int dwTransactionID, out int pdwCancelID, out IntPtr ppErrors);
        void Write(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] object[] pItemValues, int dwTransactionID, out int pdwCancelID, out IntPtr ppErrors);
        void Refresh2(OPCDATASOURCE dwSource, int dwTransactionID, out int pdwCancelID);
        void Cancel2(int dwCancelID);
    }

    [ComImport, Guid("0967B97B-36EF-423E-B6F8-6BFF1E40D39D"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCAsyncIO3 { }

    [ComImport, Guid("5946DA93-8B39-4EC8-AB3D-AA73DF5BC86F"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCItemDeadbandMgt
    {
        void SetItemDeadband(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] float[] pPercentDeadband, out IntPtr ppErrors);
        void GetItemDeadband(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, out IntPtr ppPercentDeadband, out IntPtr ppErrors);
    }

    [ComImport, Guid("3E22D313-F08B-41A5-86C8-95E95CB49FFC"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCItemSamplingMgt
    {
        void SetItemSamplingRate(int dwCount, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] phServer, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] int[] pdwRequestedSamplingRate, out IntPtr ppdwRevisedSamplingRate, out IntPtr ppErrors);
    }

    [ComImport, Guid("39C13A70-011E-11D0-9675-0020AFD8ADB3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCDataCallback
    {
        void OnDataChange(int dwTransid, int hGroup, int hrMasterquality, int hrMastererror, int dwCount,
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] int[] phClientItems, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] object[] pvValues,
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] short[] pwQualities, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] FILETIME[] pftTimeStamps,
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] int[] pErrors);
        void OnReadComplete(int dwTransid, int hGroup, int hrMasterquality, int hrMastererror, int dwCount,
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] int[] phClientItems, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] object[] pvValues,
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] short[] pwQualities, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] FILETIME[] pftTimeStamps,
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 4)] int[] pErrors);
        void OnWriteComplete(int dwTransid, int hGroup, int hrMastererr, int dwCount,
            [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 3)] int[] pClienthandles, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 3)] int[] pErrors);
        void OnCancelComplete(int dwTransid, int hGroup);
    }
}
