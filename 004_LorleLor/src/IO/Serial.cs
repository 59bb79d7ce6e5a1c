/*
 * Lists usable serial ports by trying to open COM device names with the Win32 CreateFile call.
 */
using System;
using System.Runtime.InteropServices;
using System.IO.Ports;
using System.Collections.Specialized;

namespace LorleLor.IO
{
   public class Serial
   {
      const int PURGE_RXABORT = 0x2;
      const int PURGE_RXCLEAR = 0x8;
      const int PURGE_TXABORT = 0x1;
      const int PURGE_TXCLEAR = 0x4;

      const uint GENERIC_READ =   0x80000000;
      const uint GENERIC_WRITE =   0x40000000;
      const int OPEN_EXISTING =    3;
      const int INVALID_HANDLE_VALUE = (-1);
      const int IO_BUFFER_SIZE =     1024;
      const int FILE_FLAG_OVERLAPPED =  0x40000000;
      const int ERROR_IO_PENDING =  997;
      const int WAIT_OBJECT_0 =     0;
      const int ERROR_IO_INCOMPLETE =    996;
      const int WAIT_TIMEOUT =           258;
      const uint INFINITE = 0xFFFFFFFF;

      [DllImport("kernel32.dll")] private static extern int CreateFile([MarshalAs(UnmanagedType.LPStr)]string lpFileName, uint dwDesiredAccess, uint dwShareMode, uint lpSecurityAttributes, uint dwCreationDisposition, uint dwFlagsAndAttributes, uint hTemplateFile);
      [DllImport("kernel32.dll")] private static extern int CloseHandle(int hObject);

      public Serial()
      {
      }

      /// <summary>
      /// Tries COM1 through COM11, because the loop stops before 12. Returns the names that opened,
      /// for example {"COM1","COM3"}, or an empty array when none open.
      /// </summary>
      static public string[] EnumeratePorts()
      {
         int hComm;
         StringCollection ports = new StringCollection();
         for (int i=1; i<12; i++)
         {
         // If we can open the port, add the port number to the collection
            hComm = CreateFile("COM" + i.ToString() + ":", GENERIC_READ | GENERIC_WRITE, 0, 0, 3, 0, 0);
            // -1 is INVALID_HANDLE_VALUE. Share mode 0 asks for exclusive access, so a port
            // already held by another program also fails and is left out.
            if (hComm != -1) 
            {
               ports.Add("COM" + i.ToString());
               // The test handle is closed at once, so the listed port stays free for later use.
               CloseHandle(hComm);
            }
         }
         string[] portName = new string[ports.Count];
         ports.CopyTo(portName, 0);
         return portName;
      }
   }
}
