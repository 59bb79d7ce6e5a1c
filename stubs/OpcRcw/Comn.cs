// Stand-in for the OPC common COM interop declarations (OpcRcw.Comn), outside code that can't be had here.
// Written from the calls in 010_SelriVo/src/OPC/DA: only the members those files call. COM can't run on
// this machine; a real server needs the full interface layouts of the OPC specification.
using System;
using System.Runtime.InteropServices;

namespace OpcRcw.Comn
{
    [ComImport, Guid("F31DFDE2-07B6-11D2-B2D8-0060083BA1FB"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCCommon
    {
        void SetLocaleID(int dwLcid);
        void GetLocaleID(out int pdwLcid);
        void QueryAvailableLocaleIDs(out int pdwCount, out IntPtr pdwLcid);
        void GetErrorString(int dwError, [MarshalAs(UnmanagedType.LPWStr)] out string ppString);
        void SetClientName([MarshalAs(UnmanagedType.LPWStr)] string szName);
    }

    [ComImport, Guid("F31DFDE1-07B6-11D2-B2D8-0060083BA1FB"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOPCShutdown
    {
        void ShutdownRequest([MarshalAs(UnmanagedType.LPWStr)] string szReason);
    }

    [ComImport, Guid("B196B284-BAB4-101A-B69C-00AA00341D07"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IConnectionPointContainer
    {
        void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP);
    }

    [ComImport, Guid("B196B286-BAB4-101A-B69C-00AA00341D07"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IConnectionPoint
    {
        void Advise([MarshalAs(UnmanagedType.IUnknown)] object pUnkSink, out int pdwCookie);
        void Unadvise(int dwCookie);
    }
}
