/*
 * Wraps a native channel library for serial and modem links to field controllers. A Channel is set
 * up once by Configure or by one of the ConfigureRemote overloads, which store the native channel
 * ID in m_ID, and later calls pass that ID back to the library. Each wrapper turns a nonzero
 * native return code into an IOException that carries the code as a DriverErrors value and a fixed
 * message chosen in its constructor. Remote channels register CallBack with the library, which
 * forwards each modem event to the Message event as a ChannelEventArgs. IsModem probes a port
 * directly through SerialPort, without the native library.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.IO.Ports;
using System.IO;
using SelriVo.Serialization;
namespace SelriVo.Runtime.ScadaServices {
  /// <summary>
  /// Methods that talk to the library pass m_ID, which only a configure call fills in; until then
  /// it keeps its default of 0.
  /// </summary>
  public class Channel : IDisposable {
    #region \3: public delegates :\
    public delegate void MessageDelegate(object sender, ChannelEventArgs e);
    /// <summary>
    /// Signature of the function pointer the native library is given for modem events; ID is the
    /// channel the event belongs to.
    /// </summary>
    public delegate void ModemCallBackDelegate(int ID, ModemEvents ev);
    #endregion;
    #region \3: private dll functions :\
    [DllImport("BizIO.dll")]
    static extern int CreateChannel(out int ID, [MarshalAs(UnmanagedType.LPWStr)] string comPort, int baudRate, byte byteSize, byte stopBit, byte byteParity, bool echo);
    [DllImport("BizIO.dll")]
    static extern int DeleteChannel(int ID);
    [DllImport("BizIO.dll")]
    static extern int OpenChannel(int ID);
    [DllImport("BizIO.dll")]
    static extern int CloseChannel(int ID);
    [DllImport("BizIO.dll")]
    static extern int ReadMemory(int ID, byte driverID, short code, int startAddress, int bytes, byte[] buffer);
    [DllImport("BizIO.dll")]
    static extern int WriteMemory(int ID, byte driverID, short code, int startAddress, int bytes, byte[] buffer);
    [DllImport("BizIO.dll")]
    static extern int WriteFlash(int ID, byte driverID, short code, int startAddress, int bytes, byte[] buffer);
    [DllImport("BizIO.dll")]
    static extern int EraseFlash(int ID, byte driverID, short code, int startPage, int pages);
    [DllImport("BizIO.dll")]
    static extern int ReadFlash(int ID, byte driverID, short code, int startAddress, int bytes, byte[] buffer);
    [DllImport("BizIO.dll")]
    static extern int SRBitMemory(int ID, byte driverID, short code, int startAddress, byte bit, bool bitStatus);
    [DllImport("BizIO.dll")]
    static extern int ReadMultiMemory(int ID, byte driverID, short code, byte buffersCount, int[] startAddresses, byte[] bytesCount, bool[] buffer);
    [DllImport("BizIO.dll")]
    static extern int GetConnected(int ID, out ChannelStatus connectedStatus);
    [DllImport("BizIO.dll")]
    static extern int SetTimeouts(int ID, int ReadIntervalTimeout, int ReadTotalTimeoutMultiplier, int ReadTotalTimeoutConstant, int WriteTotalTimeoutMultiplier, int WriteTotalTimeoutConstant);
    [DllImport("BizIO.dll")]
    static extern int CreateTAPIChannel(out int ID, short tapiID, byte[] configuration, ModemCallBackDelegate callBack);
    [DllImport("BizIO.dll")]
    static extern int CreateHAYESChannel(out int ID, [MarshalAs(UnmanagedType.LPWStr)] string comPort, int baudRate, byte byteSize, byte stopBit, byte byteParity, [MarshalAs(UnmanagedType.LPWStr)] string configurationString, ModemCallBackDelegate callBack);
    [DllImport("BizIO.dll")]
    static extern int CallRemote(int ID, [MarshalAs(UnmanagedType.LPWStr)] string telephoneNumber);
    [DllImport("BizIO.dll")]
    static extern int HangUpRemote(int ID);
    #endregion;
    #region \3: public events :\
    public event MessageDelegate Message;
    #endregion;
    #region \3: private members :\
    /// <summary>
    /// Native channel handle written through the out parameter of CreateChannel, CreateTAPIChannel
    /// or CreateHAYESChannel.
    /// </summary>
    private int m_ID;
    /// <summary>
    /// Set before the native create call, so a second configure call throws PORTBUSY; only a Close
    /// that returns 0 clears it again.
    /// </summary>
    private bool m_configured;
    /// <summary>
    /// Keeps the callback delegate referenced by this object so the garbage collector does not
    /// collect it while the native library may still call through its function pointer.
    /// </summary>
    private ModemCallBackDelegate m_callBack;
    #endregion;
    #region \3: public methods :\
    /// <summary>
    /// Enum arguments are narrowed to byte for the native call, so each enum value must fit in 0 to
    /// 255.
    /// </summary>
    public void Configure(string comPort, int baudRate, DataBits byteSize, SelriVo.Serialization.StopBits stopBit, ParityBits byteParity, bool echo) {
      if (m_configured) {
        throw new IOException(DriverErrors.DRIVER_E_PORTBUSY);
      }
      m_configured = true;
      // On success the library writes the new channel handle straight into m_ID.
      int ret = CreateChannel(out m_ID, comPort, baudRate, (byte)byteSize, (byte)stopBit, (byte)byteParity, echo);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Forwards the five timeout values to the native channel unchanged; it needs a configured
    /// channel for m_ID to mean anything.
    /// </summary>
    public void SetTimeouts(int ReadIntervalTimeout, int ReadTotalTimeoutMultiplier, int ReadTotalTimeoutConstant, int WriteTotalTimeoutMultiplier, int WriteTotalTimeoutConstant) {
      int ret = SetTimeouts(m_ID, ReadIntervalTimeout, ReadTotalTimeoutMultiplier, ReadTotalTimeoutConstant, WriteTotalTimeoutMultiplier, WriteTotalTimeoutConstant);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Unlike the Status property, this checks the return code and throws on a driver error.
    /// </summary>
    public ChannelStatus GetConnected() {
      ChannelStatus status;
      int ret = GetConnected(m_ID, out status);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
      return status;
    }
    /// <summary>
    /// Creates a modem channel through a TAPI device index and a raw configuration block, wiring
    /// CallBack for modem events.
    /// </summary>
    public void ConfigureRemote(short tapiID, byte[] configuration) {
      if (m_configured) {
        throw new IOException(DriverErrors.DRIVER_E_PORTBUSY);
      }
      // Stored in the field before the native call so that the pointer handed to the library stays
      // backed by a live delegate.
      m_callBack = CallBack;
      m_configured = true;
      int ret = CreateTAPIChannel(out m_ID, tapiID, configuration, m_callBack);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Creates a modem channel on a serial port driven by the configuration string, with the same
    /// callback wiring as the TAPI overload.
    /// </summary>
    public void ConfigureRemote(string comPort, int baudRate, DataBits byteSize, SelriVo.Serialization.StopBits stopBit, ParityBits byteParity, string configurationString) {
      if (m_configured) {
        throw new IOException(DriverErrors.DRIVER_E_PORTBUSY);
      }
      m_callBack = CallBack;
      m_configured = true;
      int ret = CreateHAYESChannel(out m_ID, comPort, baudRate, (byte)byteSize, (byte)stopBit, (byte)byteParity, configurationString, m_callBack);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Ignores ID and raises Message with this channel as sender; with no subscribers the event is
    /// dropped.
    /// </summary>
    private void CallBack(int ID, ModemEvents ev) {
      if (Message != null) {
        Message(this, new ChannelEventArgs(ev));
      }
    }
    /// <summary>
    /// Dials the number on a remote channel; modem progress comes back through CallBack.
    /// </summary>
    public void Call(string telephoneNumber) {
      int ret = CallRemote(m_ID, telephoneNumber);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    public void HangUp() {
      int ret = HangUpRemote(m_ID);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Does not check the native return code, so it never throws for a driver error and returns
    /// whatever the call left in status.
    /// </summary>
    public ChannelStatus Status {
      get {
        ChannelStatus status;
        GetConnected(m_ID, out status);
        return status;
      }
    }
    public void Open() {
      int ret = OpenChannel(m_ID);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Only a successful close clears m_configured; the native channel still exists until Dispose
    /// deletes it.
    /// </summary>
    public void Close() {
      if (m_ID != -1) {
        int ret = CloseChannel(m_ID);
        if (ret == 0) {
          m_configured = false;
        }
        if (ret != 0) {
          throw new IOException((DriverErrors)ret);
        }
      }
    }
    /// <summary>
    /// Allocates the output array with the requested size before the call; a negative bytes value
    /// throws OverflowException before the library is reached.
    /// </summary>
    public void ReadMemory(Drivers driver, short code, int startAddress, int bytes, out byte[] buffer) {
      buffer = new byte[bytes];
      int ret = ReadMemory(m_ID, (byte)driver, code, startAddress, bytes, buffer);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// The length sent is always the whole buffer, so to write part of it, pass an array of just
    /// those bytes.
    /// </summary>
    public void WriteMemory(Drivers driver, short code, int startAddress, byte[] buffer) {
      int ret = WriteMemory(m_ID, (byte)driver, code, startAddress, buffer.Length, buffer);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    public void WriteFlash(Drivers driver, short code, int startAddress, byte[] buffer) {
      int ret = WriteFlash(m_ID, (byte)driver, code, startAddress, buffer.Length, buffer);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Same pattern as ReadMemory but against flash: a fresh array of bytes length is filled by the
    /// library.
    /// </summary>
    public void ReadFlash(Drivers driver, short code, int startAddress, int bytes, out byte[] buffer) {
      buffer = new byte[bytes];
      int ret = ReadFlash(m_ID, (byte)driver, code, startAddress, bytes, buffer);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Works in pages rather than bytes: startPage and pages count flash pages.
    /// </summary>
    public void EraseFlash(Drivers driver, short code, int startPage, int pages) {
      int ret = EraseFlash(m_ID, (byte)driver, code, startPage, pages);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Sets or clears a single bit, numbered by bit, in the byte at startAddress according to
    /// bitStatus.
    /// </summary>
    public void SRBitMemory(Drivers driver, short code, int startAddress, byte bit, bool bitStatus) {
      int ret = SRBitMemory(m_ID, (byte)driver, code, startAddress, bit, bitStatus);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    /// <summary>
    /// Deletes the native channel without closing it first, and throws like any other call if the
    /// library reports an error.
    /// </summary>
    public void Dispose() {
      int ret = DeleteChannel(m_ID);
      if (ret != 0) {
        throw new IOException((DriverErrors)ret);
      }
    }
    #endregion;
    #region \3: internal methods :\
    /// <summary>
    /// Returns true only if the port answers OK to ATE0 and, when atcommands lists commands
    /// separated by '|', at least one of them also answers OK. For example "AT&amp;F|ATZ" sends
    /// AT&amp;F, and ATZ is tried only if the first reply lacks OK.
    /// </summary>
    internal bool IsModem(string comPort, string atcommands) {
      SerialPort port = null;
      try {
        // The probe always uses 9600 baud, 8 data bits, no parity and one stop bit, whatever the
        // channel settings are.
        port = new SerialPort(comPort, 9600, Parity.None, 8, System.IO.Ports.StopBits.One);
        port.Open();
        port.DiscardInBuffer();
        // ATE0 turns off command echo; WriteLine also appends the port's NewLine after the
        // explicit CR LF.
        port.WriteLine("ATE0\r\n");
        // Gives the modem half a second to reply, since ReadExisting returns only what has already
        // arrived.
        Thread.Sleep(500);
        string result = port.ReadExisting();
        if (result.ToUpper().Contains("OK")) {
          if (atcommands == null || atcommands == "") {
            return true;
          } else {
            string[] commands = atcommands.Split('|');
            foreach (string command in commands) {
              port.DiscardInBuffer();
              port.WriteLine(command + "\r\n");
              Thread.Sleep(500);
              string res = port.ReadExisting();
              if (res.ToUpper().Contains("OK")) {
                return true;
              }
            }
            return false;
          }
        } else {
          return false;
        }
      } catch {
        return false;
      } finally {
        if (port != null && port.IsOpen) {
          port.Close();
        }
        if (port != null) {
          port.Dispose();
        }
      }
    }
    #endregion;
  }
  /// <summary>
  /// Holds the native error code and an Italian message picked from it; ErrorCode and Message
  /// expose them.
  /// </summary>
  public class IOException : ApplicationException {
    #region \3: private members :\
    private string m_text;
    private DriverErrors m_errorCode;
    #endregion;
    #region \3: additional constructors, destructors, conversion operators :\
    /// <summary>
    /// The parameterless constructor leaves the code at its default and the text null.
    /// </summary>
    public IOException() {
    }
    public IOException(DriverErrors errorCode) {
      m_errorCode = errorCode;
      switch (errorCode) {
        case DriverErrors.DRIVER_E_PORTBUSY: {
            m_text = "Porta di comunicazione seriale già impegnata";
            break;
          }
        case DriverErrors.DRIVER_E_PORTERROR: {
            m_text = "La configurazione della porta di comunicazione è errata";
            break;
          }
        case DriverErrors.DRIVER_E_CRCERROR: {
            m_text = "Errore nella CRC";
            break;
          }
        case DriverErrors.DRIVER_E_NOCHANNEL: {
            m_text = "Non ci sono più canali disponibili per il driver";
            break;
          }
        case DriverErrors.DRIVER_E_CHANNELID: {
            m_text = "ID del  canale sconosciuto";
            break;
          }
        case DriverErrors.DRIVER_E_DRIVERID: {
            m_text = "ID del driver sconosciuto";
            break;
          }
        case DriverErrors.DRIVER_E_ILLEGALDATAADDRESS: {
            m_text = "Indirizzo non valido";
            break;
          }
        case DriverErrors.DRIVER_E_ILLEGALDATAVALUE: {
            m_text = "Dati non validi";
            break;
          }
        case DriverErrors.DRIVER_E_ILLEGALFUNCTION: {
            m_text = "Funzione di comunicazione sconosciuta";
            break;
          }
        case DriverErrors.DRIVER_E_NORESPONSE: {
            m_text = "Nessuna risposta";
            break;
          }
        case DriverErrors.DRIVER_E_PORTNOTOPEN: {
            m_text = "Il canale di comunicazione è chiuso";
            break;
          }
        case DriverErrors.DRIVER_E_TAPIERROR: {
            m_text = "Errore nelle TAPI";
            break;
          }
        case DriverErrors.E_INVALIDARG: {
            m_text = "Argomenti passati non corretti";
            break;
          }
        // Codes not listed above, including any unknown value cast from a native return code, get
        // a generic text.
        default: {
            m_text = "Errore sconosciuto";
            break;
          }
      }
    }
    #endregion;
    #region \3: public methods :\
    /// <summary>
    /// Returns a fixed string, not the message or the code.
    /// </summary>
    public override string ToString() {
      return "IO exception";
    }
    #endregion;
    #region \3: public properties :\
    public DriverErrors ErrorCode {
      get {
        return m_errorCode;
      }
    }
    /// <summary>
    /// Returns the text chosen in the constructor from the error code.
    /// </summary>
    public string Message {
      get {
        return m_text;
      }
    }
    #endregion;
  }
  /// <summary>
  /// Carries the modem event that CallBack received from the native library.
  /// </summary>
  public class ChannelEventArgs:EventArgs {
    private ModemEvents m_event;
    public ModemEvents Event {
      get {
        return m_event;
      }
    }
    public ChannelEventArgs(ModemEvents ev) {
      m_event = ev;
    }
  }
}
