/*
 * Wraps the Windows TAPI line API to list telephony devices, pick out data modems and edit a
 * modem's configuration block. Open calls lineInitializeEx and keeps the line-application handle
 * and device count, which EnumerateTAPIDevices, EnumerateModemDevices and GetDeviceInfo need;
 * Close or Dispose shuts TAPI down. Capabilities and configuration come back in variable-size
 * native buffers, which the code allocates with AllocHGlobal and reads at fixed byte offsets
 * matching the private struct layouts. Failures to start or shut down TAPI raise TAPIException,
 * while failed per-device queries mostly yield empty strings.
 */
using System;
using System.Runtime.InteropServices;
using System.IO.Ports;

using LorleLor.Exceptions;

namespace LorleLor.IO
{
   public class TAPI:IDisposable
   {
      /// <summary>
      /// Sequential, byte-packed copy of the Win32 GUID layout: 4 + 2 + 2 + 8 bytes.
      /// </summary>
      [StructLayout(LayoutKind.Sequential, Pack = 1)]
      private struct GUID
      {
         public uint Data1; //UInt32
         public ushort Data2;
         public ushort Data3;
         [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
         public byte[] Data;
      };

      /// <summary>
      /// Byte-packed copy of the TAPI LINEDEVCAPS header. Only its Marshal.SizeOf is used, as the
      /// first buffer size in GetDeviceInfo, which reads fields by offset: dwNeededSize at 4,
      /// dwLineNameOffset at 36, dwBearerModes at 52 and dwMediaModes at 60.
      /// </summary>
      [StructLayout(LayoutKind.Sequential, Pack = 1)]
      private struct LINEDEVCAPS 
      {
         public uint dwTotalSize;
         public uint dwNeededSize ;
         public uint dwUsedSize;
         public uint dwProviderInfoSize;
         public uint dwProviderInfoOffset;
         public uint dwSwitchInfoSize;
         public uint dwSwitchInfoOffset;
         public uint dwPermanentLineID;
         public uint dwLineNameSize;
         public uint dwLineNameOffset;
         public uint dwStringFormat; 
         public uint dwAddressModes;
         public uint dwNumAddresses;
         public uint dwBearerModes;
         public uint dwMaxRate;
         public uint dwMediaModes;
         public uint dwGenerateToneModes;
         public uint dwGenerateToneMaxNumFreq;
         public uint dwGenerateDigitModes;
         public uint dwMonitorToneMaxNumFreq;
         public uint dwMonitorToneMaxNumEntries;
         public uint dwMonitorDigitModes;
         public uint dwGatherDigitsMinTimeout;
         public uint dwGatherDigitsMaxTimeout;
         public uint dwMedCtlDigitMaxListSize;
         public uint dwMedCtlMediaMaxListSize;
         public uint dwMedCtlToneMaxListSize;
         public uint dwMedCtlCallStateMaxListSize;
         public uint dwDevCapFlags;
         public uint dwMaxNumActiveCalls;
         public uint dwAnswerMode;
         public uint dwRingModes;
         public uint dwLineStates;
         public uint dwUUIAcceptSize;  
         public uint dwUUIAnswerSize;
         public uint dwUUIMakeCallSize;
         public uint dwUUIDropSize;
         public uint dwUUISendUserUserInfoSize;
         public uint dwUUICallInfoSize;
         LINEDIALPARAMS MinDialParams;        
         LINEDIALPARAMS MaxDialParams;
         LINEDIALPARAMS DefaultDialParams;
         public uint dwNumTerminals;                       
         public uint dwTerminalCapsSize;
         public uint dwTerminalCapsOffset;
         public uint dwTerminalTextEntrySize;                       
         public uint dwTerminalTextSize ;
         public uint dwTerminalTextOffset;            
         public uint dwDevSpecificSize ;
         public uint dwDevSpecificOffset;
         public uint dwLineFeatures;
         public uint dwSettableDevStatus;
         public uint dwDeviceClassesSize;
         public uint dwDeviceClassesOffset;
         GUID PermanentLineGuid;    
      };

      [StructLayout(LayoutKind.Sequential, Pack = 1)]
      private struct LINEDIALPARAMS 
      {
         public uint dwDialPause;
         public uint dwDialSpeed;
         public uint dwDigitDuration;
         public uint dwWaitForDialtone;
      };


      /// <summary>
      /// Receives the provider extension ID from lineNegotiateAPIVersion.
      /// </summary>
      private struct LINEEXTENSIONID 
      {
         public uint dwExtensionID0;
         public uint dwExtensionID1;
         public uint dwExtensionID2;
         public uint dwExtensionID3;
      };

      /// <summary>
      /// Filled in by Open before lineInitializeEx: dwTotalSize holds the struct's own size and
      /// dwOptions selects event-based notification.
      /// </summary>
      private struct LINEINITIALIZEEXPARAMS 
      {
         public uint dwTotalSize;
         public uint dwNeededSize;
         public uint dwUsedSize;
         public uint dwOptions;
         public uint Handle;
         public uint dwCompletionKey;
      };

      /// <summary>
      /// Layout of the TAPI VARSTRING header that lineGetDevConfig writes at the start of its
      /// buffer; ShowConfigurationDialog reads dwStringSize at byte 16 and dwStringOffset at byte
      /// 20.
      /// </summary>
      private struct VARSTRING 
       {
         uint dwTotalSize;
         uint dwNeededSize;
         uint dwUsedSize;
         uint dwStringFormat;
         uint dwStringSize;
         uint dwStringOffset;
      };



      private const uint LINEINITIALIZEEXOPTION_USEEVENT = 0x00000002;

      /// <summary>
      /// TAPI versions keep the major number in the high word and the minor in the low word, so
      /// these two values stand for 1.0 and 2.2, the negotiation range.
      /// </summary>
      private const uint TAPI_VERSION_1_0 = 0x00010000;

      private const uint TAPI_VERSION = 0x00020002;


      private const uint LINEERR_REINIT = 0x80000052;
      private const uint LINEERR_INVALAPPHANDLE = 0x80000014;  // 2147483668
      private const uint LINEERR_RESOURCEUNAVAIL = 0x8000004B; // 2147483723
      private const uint LINEERR_NOMEM = 0x80000044; // 2147483716
      private const uint LINEERR_UNINITIALIZED = 0x80000050; // 2147483728

      /// <summary>
      /// Bit masks that GetDeviceInfo tests against dwBearerModes and dwMediaModes to recognise a
      /// voice-bearer data modem.
      /// </summary>
      private const int LINEBEARERMODE_VOICE = 0x00000001;
      private const int LINEMEDIAMODE_DATAMODEM = 0x00000010;

      [DllImport("Tapi32.dll", CharSet = CharSet.Auto)]
      private static extern uint lineInitializeEx(out int lphLineApp, IntPtr hInstance, IntPtr lpfnCallback, string lpszFriendlyAppName, out uint lpdwNumDevs,
                                                 out uint lpdwAPIVersion, out LINEINITIALIZEEXPARAMS lpLineInitializeExParam);
      [DllImport("Tapi32.dll", CharSet = CharSet.Auto)]
      private static extern uint lineShutdown(int hLineApp);

      [DllImport("Tapi32.dll", CharSet = CharSet.Auto)]
      private static extern uint lineGetDevCaps(int hLineApp, uint dwDeviceID, uint dwAPIVersion, uint dwExtVersion, [Out]IntPtr lpLineDevCaps);

      [DllImport("Tapi32.dll", CharSet = CharSet.Auto)]
      private static extern uint lineNegotiateAPIVersion(int hLineApp, uint dwDeviceID, uint dwAPILowVersion, uint dwAPIHighVersion, out uint lpdwAPIVersion, out LINEEXTENSIONID lpExtensionID);

      [DllImport("Tapi32.dll", CharSet = CharSet.Auto)]
      private static extern uint lineConfigDialogEdit(uint dwDeviceID, IntPtr hwndOwner, [In, MarshalAs(UnmanagedType.LPStr)]string lpszDeviceClass, [In]IntPtr lpDeviceConfigIn, uint dwSize, [Out]IntPtr lpDeviceConfigOut);

      [DllImport("Tapi32.dll", CharSet = CharSet.Ansi)]
      private static extern uint lineGetDevConfig(uint dwDeviceID, [Out]IntPtr lpDeviceConfig, [In, MarshalAs(UnmanagedType.LPStr)]string lpszDeviceClass);

      /// <summary>
      /// Size in bytes of every configuration buffer; ShowConfigurationDialog reads and writes this
      /// many bytes of the caller's array.
      /// </summary>
      public const int CONFIG_BUFFER_LEN = 2048;

      /// <summary>
      /// Line-application handle from lineInitializeEx; 0 means TAPI is not open, and the
      /// enumeration methods check for it.
      /// </summary>
      private int m_hLineApp;
      /// <summary>
      /// Device count reported by lineInitializeEx; device IDs run from 0 to m_NumDevs - 1.
      /// </summary>
      private uint m_NumDevs;

      public TAPI()
      {
         m_hLineApp = 0;
      }

      /// <summary>
      /// Initializes TAPI for this object and stores the handle and device count only on success. A
      /// LINEERR_REINIT result gets its own message; any other nonzero code throws a TAPIException
      /// without one.
      /// </summary>
      public void Open()
      {
         LINEINITIALIZEEXPARAMS lpLineInitializeExParam = new LINEINITIALIZEEXPARAMS();
         lpLineInitializeExParam.dwOptions = LINEINITIALIZEEXOPTION_USEEVENT;
         lpLineInitializeExParam.dwTotalSize = (uint)Marshal.SizeOf(typeof(LINEINITIALIZEEXPARAMS));
         uint lpdwNumDevs;
         uint lpdwAPIVersion = TAPI_VERSION;
         int hLineApp;
         uint err = lineInitializeEx(out hLineApp, IntPtr.Zero, IntPtr.Zero, "Ciao", out lpdwNumDevs, out lpdwAPIVersion, out lpLineInitializeExParam);
         if (err ==0)
         {
            m_hLineApp =  hLineApp;
            m_NumDevs = lpdwNumDevs;
         }
         else
         {
            if (err==LINEERR_REINIT)
            {
               throw new TAPIException("Impossibile inizializzare TAPI");
            }
            else
            {
               throw new TAPIException();
            }
         }
      }

      /// <summary>
      /// Delegates to Close, so a shutdown failure propagates out of Dispose.
      /// </summary>
      public void Dispose()
      {
         try
         {
            Close();
         }
         catch (TAPIException e)
         {
            throw e;
         }
      }
      /// <summary>
      /// Does nothing when TAPI is not open. A successful lineShutdown resets the handle to 0, so a
      /// second Close does nothing; a failed one keeps the handle and throws.
      /// </summary>
      public void Close()
      {
         if (m_hLineApp != 0)
         {
            if (lineShutdown(m_hLineApp) == 0)
            {
               m_hLineApp = 0;
            }
            else
            {
               throw new TAPIException("Impossibile chiudere TAPI");
            }
         }
      }


      /// <summary>
      /// Returns null before Open; otherwise one entry per device index, with an empty string for
      /// any device whose capabilities cannot be read.
      /// </summary>
      public string[] EnumerateTAPIDevices() 
      {
         string[] devices = null;
         if (m_hLineApp!=0)
         {
            devices=new string[m_NumDevs];
            for (int i=0; i<m_NumDevs; i++)
            {
               devices[i]=GetDeviceInfo(i, false);
            }
         }
         return devices;
      }

      /// <summary>
      /// Works in two passes: the first gathers names filtered to modems and counts the non-empty
      /// ones, and the second copies them into parallel arrays that keep each modem's TAPI device
      /// index. With three devices where only index 1 is not a modem, the results are names {d0,
      /// d2} and IDs {0, 2}. Both outputs stay null before Open or when no modem is found.
      /// </summary>
      public void EnumerateModemDevices(out string[] ModemNames, out int[]ModemIDs) 
      {
         string[] devices=null;
         ModemIDs=null;
         ModemNames=null;

         if (m_hLineApp!=0)
         {
            int nModems=0;
            devices=new string[m_NumDevs];
            for (int i=0; i<m_NumDevs; i++)
            {
               devices[i]=GetDeviceInfo(i, true);
               if (devices[i]!="")
               {
                  nModems++;
               }
            }

            if (nModems>0)
            {
               int k=0;
               ModemNames=new string[nModems];
               ModemIDs=new int[nModems];
               for (int i=0; i<m_NumDevs; i++)
               {
                  if (devices[i]!="")
                  {
                     ModemNames[k]=devices[i];
                     ModemIDs[k]=i;
                     k++;
                  }
               }
            }
         }
      }


      /// <summary>
      /// Asks for a version between 1.0 and 2.2 for one device and returns the agreed value, or 0
      /// when negotiation fails; GetDeviceInfo passes the result straight on to lineGetDevCaps.
      /// </summary>
      public uint NegotiateTAPIVersion(int hLineApp, int deviceID)
      {
         uint lpdwAPIVersion;
         LINEEXTENSIONID lpExtensionID;

         if (lineNegotiateAPIVersion(hLineApp, (uint)deviceID, TAPI_VERSION_1_0, TAPI_VERSION, out lpdwAPIVersion, out lpExtensionID)!=0)
         {
            return 0;
         }
         return lpdwAPIVersion;
      }


      /// <summary>
      /// Opens the TAPI configuration dialog for deviceID and returns false if lineGetDevConfig or
      /// the dialog call fails. On success it copies the edited 2048-byte block back into
      /// configuration and returns true. When Default is true the dialog starts from the device's
      /// current settings; otherwise the caller's bytes replace the whole buffer first. In both
      /// cases configuration must hold at least CONFIG_BUFFER_LEN bytes.
      /// </summary>
      public bool ShowConfigurationDialog(int deviceID, ref byte[] configuration, bool Default)
      {
         IntPtr pConf = IntPtr.Zero;
         IntPtr pNewConf=IntPtr.Zero;

         try
         {
            pConf = Marshal.AllocHGlobal(CONFIG_BUFFER_LEN);
            // Zeroes the buffer in 4-byte steps, then writes CONFIG_BUFFER_LEN into the first
            // Int32, the VARSTRING dwTotalSize, so TAPI knows how much room it has.
            for (int i=0; i<CONFIG_BUFFER_LEN; i+=4)
            {
               Marshal.WriteInt32(pConf, i, 0);
            }
            Marshal.WriteInt32(pConf, CONFIG_BUFFER_LEN);

            if (lineGetDevConfig(unchecked((uint)deviceID), pConf, "comm/datamodem")==0)
            {
               // Inizializza il buffer con le impostazioni attuali...
               if (!Default)
               {
                  // This overwrites all 2048 bytes, VARSTRING header included, so the offset and
                  // size read below come from the caller's bytes; the array must therefore carry a
                  // valid header, such as one this method returned earlier.
                  for (int i=0; i<CONFIG_BUFFER_LEN; i++)
                  {
                     Marshal.WriteByte(pConf, i, configuration[i]);
                  }
               }

               try
               {
                  pNewConf = Marshal.AllocHGlobal(CONFIG_BUFFER_LEN);
               }
               catch (OutOfMemoryException)
               {
                  throw new TAPIException("Memoria insuffuciente per l'operazione");
               }

               for (int i=0; i<CONFIG_BUFFER_LEN; i+=4)
               {
                  Marshal.WriteInt32(pNewConf, i, 0);
               }

               Marshal.WriteInt32(pNewConf, CONFIG_BUFFER_LEN);

               // The input config starts at the buffer address plus dwStringOffset (byte 20), and
               // its size is the Int32 at byte 16, which is dwStringSize; the constant
               // LINEMEDIAMODE_DATAMODEM equals 16 and serves here only as that offset. A zero
               // owner window and a null device class are passed.
               if (lineConfigDialogEdit(unchecked((uint)deviceID), IntPtr.Zero, null, (IntPtr)((long)pConf + Marshal.ReadInt32(pConf, 20)), (uint)Marshal.ReadInt32(pConf, LINEMEDIAMODE_DATAMODEM), pNewConf)==0)
               {   
                  // Copies the whole output buffer, header included, which is the form the
                  // non-Default path above reads on a later call.
                  for (int i=0; i<CONFIG_BUFFER_LEN; i++)
                  {
                     configuration[i]=Marshal.ReadByte(pNewConf, i);
                  }
                  Marshal.FreeHGlobal(pNewConf);
                  Marshal.FreeHGlobal(pConf);
                  return true;
               }
               else
               {
                  Marshal.FreeHGlobal(pNewConf);
               }
            }
            Marshal.FreeHGlobal(pConf);
         }
         catch (OutOfMemoryException)
         {
            throw new TAPIException("Memoria insuffuciente per l'operazione");
         }
         return false;
      }
      
      /// <summary>
      /// Returns the line name of one device, or an empty string when its capabilities cannot be
      /// read. With modem true, it also returns an empty string unless the device has both the
      /// voice bearer bit and the data-modem media bit. Throws TAPIException if Open has not
      /// succeeded.
      /// </summary>
      public string GetDeviceInfo(int deviceID, bool modem)
      {
         IntPtr pinfo=IntPtr.Zero;
         int size;
         bool matchClass=false;

         if (m_hLineApp!=0)
         {
            uint lpdwAPIVersion;
            lpdwAPIVersion=NegotiateTAPIVersion(m_hLineApp, deviceID);
            // Starts with the fixed struct size and grows the buffer until TAPI reports it big
            // enough; each pass first writes the current size as dwTotalSize.
            size=Marshal.SizeOf(typeof(LINEDEVCAPS));
            while (true)
            {
               try
               {
                  pinfo=Marshal.AllocHGlobal(size);
               }
               catch (OutOfMemoryException)
               {
                  throw new TAPIException("Memoria insuffuciente per l'operazione");
               }

               Marshal.WriteInt32(pinfo, size);
               if (lineGetDevCaps(m_hLineApp, unchecked((uint)deviceID), lpdwAPIVersion, 0, pinfo)!=0)
               {
                  Marshal.FreeHGlobal(pinfo);
                  return "";
               }

               // Offsets 52 and 60 are dwBearerModes and dwMediaModes in the LINEDEVCAPS layout
               // above; for example, bearer bit 0x1 together with media bit 0x10 passes the modem
               // test.
               int dwBerarerModes=Marshal.ReadInt32(pinfo, 52);
               int dwMediaModes=Marshal.ReadInt32(pinfo, 60);

               if (((dwBerarerModes & LINEBEARERMODE_VOICE) !=0) && ((dwMediaModes & LINEMEDIAMODE_DATAMODEM)!=0))
               {
                  matchClass=true;
               }
               if (!modem)
               {
                  matchClass=true;
               }

               // Stops once dwNeededSize (byte 4) fits within dwTotalSize (byte 0). Otherwise it
               // frees the buffer and retries at the needed size: 400 needed in a 300-byte buffer
               // gives a second pass with 400 bytes.
               if (Marshal.ReadInt32(pinfo, 4)<=Marshal.ReadInt32(pinfo))
               {
                  break;
               }
               else
               {
                  size= Marshal.ReadInt32(pinfo, 4);
                  Marshal.FreeHGlobal(pinfo);
                  pinfo = IntPtr.Zero;
               }      
            }
            // Reads the line name as UTF-16 from the buffer address plus dwLineNameOffset (byte
            // 36), taken from the final, large-enough query.
            string InfoString=Marshal.PtrToStringUni((IntPtr)((long)pinfo + Marshal.ReadInt32(pinfo, 36)));

            Marshal.FreeHGlobal(pinfo);
            if (matchClass)
            {
               return InfoString;
            }
            return "";
         }
         throw new TAPIException();
      }
   }
}
