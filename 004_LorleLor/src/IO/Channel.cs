/*
 * Wraps one channel of the native BizIO.dll library in a managed object identified by the integer
 * handle m_ID. The native channel is created once, either as a direct serial link by Configure or
 * as a modem link by one of the ConfigureRemote overloads. It is then opened with Open, used for
 * memory and flash transfers through a chosen driver, and ended with Close and Dispose. Each
 * wrapper except the Status property turns a nonzero native return code into an IOException that
 * carries the code as DriverErrors. Modem links send native events back through CallBack, which
 * raises the Message event.
 */
using System;
using System.Runtime.InteropServices;
using System.IO.Ports;

namespace LorleLor.IO
{
   public class Channel: IDisposable
   {
      /// <summary>
      /// Signature of the Message event; the ChannelEventArgs carries the modem event reported by
      /// the native library.
      /// </summary>
      public delegate void  MessageDelegate(object sender, ChannelEventArgs   e);
      /// <summary>
      /// Passed to CreateTAPIChannel and CreateHAYESChannel as the native callback, which reports a
      /// channel ID and a ModemEvents value.
      /// </summary>
      public delegate void ModemCallBackDelegate(int ID, ModemEvents ev);

      /// <summary>
      /// Each value is cast to byte and sent as the driverID argument of every memory and flash
      /// call, selecting the native driver for that call.
      /// </summary>
      public enum Drivers: byte
      {
         DRIVER_IPIC = 100,
         DRIVER_EZ80 = 102,
         DRIVER_EZ80PLUS = 103,
         DRIVER_MODBUSRTU = 104,
         DRIVER_MODBUSASCII = 105,
         DRIVER_MODULO = 106,
		   DRIVER_SIMULATOR = 199,
		    DRIVER_MODBUSASCII_VIPENERGY = 230
      };

      public enum DataBits: byte
      {
         BIT8 = 8,
         BIT7 = 7
      };

      /// <summary>
      /// Names and values 0-2 follow the Win32 DCB stop-bit constants and reach the native library
      /// as a byte.
      /// </summary>
      public enum StopBits: byte
      {
         ONESTOPBIT = 0,
         ONE5STOPBITS = 1,
         TWOSTOPBITS = 2
      };

      /// <summary>
      /// Names and values 0-4 follow the Win32 DCB parity constants and reach the native library as
      /// a byte.
      /// </summary>
      public enum ParityBits: byte
      {
         NOPARITY = 0,
         ODDPARITY = 1,
         EVENPARITY = 2,
         MARKPARITY = 3,
         SPACEPARITY = 4
      };
   
      /// <summary>
      /// The wrappers below treat 0 from these entry points as success and any other value as a
      /// DriverErrors code.
      /// </summary>
      [DllImport("BizIO.dll")] private static extern int CreateChannel(out int ID, [MarshalAs(UnmanagedType.LPWStr)]string comPort, int baudRate, byte byteSize, byte stopBit, byte byteParity, bool echo);
      [DllImport("BizIO.dll")] private static extern int DeleteChannel(int ID);
      [DllImport("BizIO.dll")] private static extern int OpenChannel(int ID);
      [DllImport("BizIO.dll")] private static extern int CloseChannel(int ID);
      [DllImport("BizIO.dll")] private static extern  int ReadMemory(int ID, byte driverID, Int16 code, int startAddress, int bytes, [In, Out] byte[] buffer);
      [DllImport("BizIO.dll")] private static extern int WriteMemory(int ID, byte driverID, Int16 code, int startAddress, int bytes, [In, Out] byte[] buffer);
      [DllImport("BizIO.dll")] private static extern int WriteFlash(int ID, byte driverID, Int16 code, int startAddress, int bytes, [In, Out] byte[] buffer);
      [DllImport("BizIO.dll")] private static extern int EraseFlash(int ID, byte driverID, Int16 code, int startPage, int pages);
      [DllImport("BizIO.dll")] private static extern int ReadFlash(int ID, byte driverID, Int16 code, int startAddress, int bytes, [In, Out] byte[] buffer);
      [DllImport("BizIO.dll")] private static extern int SRBitMemory(int ID, byte driverID, Int16 code, int startAddress, byte bit, bool bitStatus);
      [DllImport("BizIO.dll")] private static extern int ReadMultiMemory(int ID, byte driverID, Int16 code, byte buffersCount, int[] startAddresses, byte[] bytesCount, [In, Out]bool[] buffer);
      [DllImport("BizIO.dll")] private static extern int GetConnected(int ID, out ChannelStatus connectedStatus);
      /// <summary>
      /// The five arguments carry the names of the Win32 COMMTIMEOUTS fields and are passed through
      /// unchanged by the public SetTimeouts overload.
      /// </summary>
      [DllImport("BizIO.dll")] private static extern int SetTimeouts(int ID, int ReadIntervalTimeout, int ReadTotalTimeoutMultiplier, int ReadTotalTimeoutConstant, int WriteTotalTimeoutMultiplier, int WriteTotalTimeoutConstant);

      /// <summary>
      /// configuration is a raw byte block handed to the native side as is; callBack receives the
      /// modem events for the new channel.
      /// </summary>
      [DllImport("BizIO.dll")] private static extern int CreateTAPIChannel(out int ID, Int16 tapiID, byte[] configuration, ModemCallBackDelegate callBack);
      
      [DllImport("BizIO.dll")] private static extern int CreateHAYESChannel(out int ID, [MarshalAs(UnmanagedType.LPWStr)]string comPort, int baudRate, byte byteSize, byte stopBit, byte byteParity, [MarshalAs(UnmanagedType.LPWStr)]string configurationString, ModemCallBackDelegate callBack);

      [DllImport("BizIO.dll")] private static extern int CallRemote(int ID, [MarshalAs(UnmanagedType.LPWStr)]string telephoneNumber);

      [DllImport("BizIO.dll")] private static extern int HangUpRemote(int ID);

      public event MessageDelegate Message;

      /// <summary>
      /// Native handle written by CreateChannel, CreateTAPIChannel or CreateHAYESChannel. It stays
      /// 0 until a configure method runs, and every other call passes it unchanged.
      /// </summary>
      int m_ID;
      /// <summary>
      /// Set by whichever configure method runs first and never cleared, so one Channel object can
      /// create only one native channel.
      /// </summary>
      bool m_configured;
      /// <summary>
      /// Keeps the delegate given to native code reachable for as long as this Channel lives, so
      /// the garbage collector cannot reclaim it while the library still holds its function
      /// pointer.
      /// </summary>
      ModemCallBackDelegate m_callBack;
      
      public Channel()
      {
      }

      /// <summary>
      /// Creates a direct serial channel and must run before Open. The enum arguments are cast to
      /// bytes: for example, DataBits.BIT8 is sent as 8 and ParityBits.EVENPARITY as 2.
      /// </summary>
      public void Configure(string comPort, int baudRate, DataBits byteSize, StopBits stopBit, ParityBits byteParity, bool echo)
      {
         if (m_configured)
         {
            throw new IOException(DriverErrors.DRIVER_E_PORTBUSY);
         }
         // Set before the native call, so even a failed creation makes any later configure call
         // throw DRIVER_E_PORTBUSY.
         m_configured = true;
         int error = CreateChannel(out m_ID, comPort, baudRate, (byte)byteSize, (byte)stopBit, (byte)byteParity, echo);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }
      }

		/// <summary>
		/// This public overload takes five arguments, so C# resolves the inner call to the
		/// six-argument extern by argument count and it does not recurse.
		/// </summary>
		public void SetTimeouts(int ReadIntervalTimeout, int ReadTotalTimeoutMultiplier, int ReadTotalTimeoutConstant, int WriteTotalTimeoutMultiplier, int WriteTotalTimeoutConstant)
		{
			int error = SetTimeouts(m_ID, ReadIntervalTimeout, ReadTotalTimeoutMultiplier, ReadTotalTimeoutConstant, WriteTotalTimeoutMultiplier, WriteTotalTimeoutConstant);
			if (error!=0)
			{
				throw new IOException((DriverErrors)error);
			}
		}

		/// <summary>
		/// Same overload rule as SetTimeouts: this zero-argument method calls the two-argument
		/// extern and throws on a nonzero code.
		/// </summary>
		public ChannelStatus GetConnected()
		{
         ChannelStatus connectedStatus;
			int error = GetConnected(m_ID, out connectedStatus);
			if (error!=0)
			{
				throw new IOException((DriverErrors)error);
			}
			return connectedStatus;
		}



      /// <summary>
      /// Creates a TAPI modem channel for the given TAPI device ID. The callback delegate is built
      /// and stored before the native call, so it is already alive when the library receives it.
      /// </summary>
      public void ConfigureRemote(Int16 tapiID, byte[] configuration)
      {
         if (m_configured)
         {
            throw new IOException(DriverErrors.DRIVER_E_PORTBUSY);
         }
         m_callBack = new ModemCallBackDelegate(CallBack);
         m_configured = true;
         int error = CreateTAPIChannel(out m_ID, tapiID, configuration, m_callBack);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }       
      }

      /// <summary>
      /// Creates a modem channel on a COM port and passes configurationString along with the serial
      /// settings; it follows the same one-time rule as Configure.
      /// </summary>
      public void ConfigureRemote(string comPort, int baudRate, DataBits byteSize, StopBits stopBit, ParityBits byteParity, string configurationString)
      {
         if (m_configured)
         {
            throw new IOException(DriverErrors.DRIVER_E_PORTBUSY);
         }
         m_callBack = new ModemCallBackDelegate(CallBack);
         m_configured = true;

         int error = CreateHAYESChannel(out m_ID, comPort, baudRate, (byte)byteSize, (byte)stopBit, (byte)byteParity, configurationString, m_callBack); 
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }       
      }
      
      /// <summary>
      /// Native callback target: wraps the ModemEvents value in a ChannelEventArgs and raises
      /// Message with this Channel as sender. When there are no subscribers, the event is dropped.
      /// </summary>
      private void CallBack(int ID, ModemEvents ev)
      {
         if (Message!=null)
         {
            Message(this, new ChannelEventArgs(ev));
         }
      }


      /// <summary>
      /// Dials telephoneNumber through the native CallRemote on the channel held in m_ID.
      /// </summary>
      public void Call(string telephoneNumber)
      {
         int error = CallRemote(m_ID, telephoneNumber);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }
      }

      public void HangUp()
      {
         int error = HangUpRemote(m_ID);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }
      }

      /// <summary>
      /// Unlike GetConnected(), this property discards the native return code, so it returns
      /// whatever status the call left and never throws.
      /// </summary>
      public ChannelStatus Status
      {
         get
         {
            ChannelStatus connectedStatus; 
            GetConnected(m_ID, out connectedStatus);
            return connectedStatus;
         }
      }


      /// <summary>
      /// Opens the channel created by a configure method; memory and flash calls are made between
      /// Open and Close.
      /// </summary>
      public void Open()
      {
         int error = OpenChannel(m_ID);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }
      }

      public void Close()
      {
         int error = CloseChannel(m_ID);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }      
      }

      /// <summary>
      /// Allocates a new array of exactly bytes elements and lets the native call fill it, so bytes
      /// = 16 yields a 16-byte buffer. A negative count throws while allocating, before the native
      /// call.
      /// </summary>
      public void ReadMemory(Drivers driver, Int16 code, int startAddress, int bytes, out byte[] buffer)
      {
         buffer = new byte[bytes];
         int error = ReadMemory(m_ID, (byte)driver, code, startAddress, bytes, buffer);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }  
      }

      /// <summary>
      /// Writes the whole buffer, taking the byte count from buffer.Length, so a null buffer throws
      /// before the native call is reached.
      /// </summary>
      public void WriteMemory(Drivers driver, Int16 code, int startAddress, [In, Out] byte[] buffer)
      {
         int error = WriteMemory(m_ID, (byte)driver, code, startAddress, buffer.Length, buffer);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }  
      }

      /// <summary>
      /// Same length rule as WriteMemory; the bytes go to the native WriteFlash entry point.
      /// </summary>
      public void WriteFlash(Drivers driver, Int16 code, int startAddress, [In, Out] byte[] buffer)
      {
         int error = WriteFlash(m_ID, (byte)driver, code, startAddress, buffer.Length, buffer);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }  
      }

      public void ReadFlash(Drivers driver, Int16 code, int startAddress, int bytes, out byte[] buffer)
      {
         buffer = new byte[bytes];
         int error = ReadFlash(m_ID, (byte)driver, code, startAddress, bytes, buffer);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }  
      }

      /// <summary>
      /// startPage and pages are passed straight through, so the range is counted in pages rather
      /// than bytes.
      /// </summary>
      public void EraseFlash(Drivers driver, Int16 code, int startPage, int pages)
      {
         int error = EraseFlash(m_ID, (byte)driver, code, startPage, pages);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }  
      }

      /// <summary>
      /// Passes a single bit index and its wanted state for startAddress to the native call; no
      /// buffer is involved.
      /// </summary>
      public void SRBitMemory(Drivers driver, Int16 code, int startAddress, byte bit, bool bitStatus)
      {
         int error = SRBitMemory(m_ID, (byte)driver, code, startAddress, bit, bitStatus);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }  
      }

      /// <summary>
      /// Deletes the native channel. A nonzero code is thrown from Dispose itself, so leaving a
      /// using block can raise an IOException.
      /// </summary>
      public void Dispose() 
      {
         int error = DeleteChannel(m_ID);
         if (error!=0)
         {
            throw new IOException((DriverErrors)error);
         }  
      }
   }
}
