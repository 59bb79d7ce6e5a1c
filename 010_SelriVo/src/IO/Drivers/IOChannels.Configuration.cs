using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.IO.Ports;
using System.IO;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers
{
	/// <summary>
	/// Channels Configuration
	/// </summary>
	public class ChannelsConfiguration
	{
		/// <summary>
		/// TCPIP Listener
		/// </summary>
		public TCPIPListenerConfiguration Listener { get;set; }
		/// <summary>
		/// Channels List Configuration
		/// Serial and TCP and other channels
		/// </summary>
		[XmlArray("Channels")]
        [XmlArrayItem("Channel", typeof(ChannelConfiguration))]
        [XmlArrayItem("SerialChannel", typeof(SerialChannelConfiguration))]
        [XmlArrayItem("TCPIPChannel", typeof(TCPChannelConfiguration))]
		[XmlArrayItem("UDPChannel", typeof(UDPChannelConfiguration))]
		[XmlArrayItem("IOVirtualChannel", typeof(IOVirtualChannelConfiguration))]
		public List<ChannelConfiguration> Channels { get; set; }
		/// <summary>
		/// Channel Default Speed
		/// MEDIUM by default
		/// </summary>
		public Channel.ChannelSpeeds ChannelsSpeed = Channel.ChannelSpeeds.MEDIUM;

		/// <summary>
		/// Constructor
		/// </summary>
		public ChannelsConfiguration()
		{
			Channels = new List<ChannelConfiguration>();
			Listener = new TCPIPListenerConfiguration();
		}

		/// <summary>
		/// Load Channels configuration
		/// from a XML file serialized
		/// </summary>
		/// <param name="filename">Full filename to load</param>
		/// <returns>ChannelsConfiguration object</returns>
		public static ChannelsConfiguration Load(string filename)
		{
			FileStream fs = null;
			try
			{
				fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
				XmlSerializer ser = new XmlSerializer(typeof(ChannelsConfiguration));
				ChannelsConfiguration cc = ser.Deserialize(fs) as ChannelsConfiguration;
				Channel.ChannelSpeed = cc.ChannelsSpeed;
				return cc;
			}
			catch (Exception ex) { throw ex; }
			finally
			{
				if (fs != null) fs.Close();
			}
		}

		/// <summary>
		/// Save Channels Configuration
		/// to a XML file serialized
		/// </summary>
		/// <param name="filename">Output filename</param>
		/// <param name="channeltosave">ChannelsConfiguration object</param>
		public static void Save(string filename, ChannelsConfiguration channeltosave)
		{
			FileStream fs = null;
			try
			{
				fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
				XmlSerializer ser = new XmlSerializer(channeltosave.GetType());
				ser.Serialize(fs, channeltosave);
			}
			catch (Exception ex) { throw ex; }
			finally
			{
				if (fs != null) fs.Close();
			}
		}

		/// <summary>
		/// Returns first enabled Channel Configuration
		/// </summary>
		/// <returns></returns>
		public ChannelConfiguration GetFirstEnabled()
		{
			foreach (ChannelConfiguration cc in Channels)
			{
				//Check
				if (cc.Enabled == true)
				{
					return cc;
				}
			}

			//No Enabled Channels
			return null;
		}

		/// <summary>
		/// Returns first enabled Serial Channel Configuration
		/// </summary>
		/// <returns></returns>
		public ChannelConfiguration GetFirstSerialEnabled()
		{
			foreach (ChannelConfiguration cc in Channels)
			{
				//Check
				if (cc is SerialChannelConfiguration 
					&& cc.Enabled == true)
				{
					return cc;
				}
			}

			//No Serial Enabled Channels
			return null;
		}

		/// <summary>
		/// Returns first enabled TCP/IP Channel Configuration
		/// </summary>
		/// <returns></returns>
		public ChannelConfiguration GetFirstTCPEnabled()
		{
			foreach (ChannelConfiguration cc in Channels)
			{
				//Check
				if (cc is TCPChannelConfiguration
					&& cc.Enabled == true)
				{
					return cc;
				}
			}

			//No TCP Enabled Channels
			return null;
		}

		/// <summary>
		/// Get First TCP/IP Channel enabled or not
		/// </summary>
		/// <returns></returns>
		public TCPChannelConfiguration GetFirstTCPIP()
		{
			foreach (ChannelConfiguration cc in Channels)
			{
				//Check
				if (cc is TCPChannelConfiguration)
				{
					return cc as TCPChannelConfiguration;
				}
			}

			//No Channel
			return null;
		}

		/// <summary>
		/// Get First Serial Channel enabled or not
		/// </summary>
		/// <returns></returns>
		public SerialChannelConfiguration GetFirstSerial()
		{
			foreach (ChannelConfiguration cc in Channels)
			{
				//Check
				if (cc is SerialChannelConfiguration)
				{
					return cc as SerialChannelConfiguration;
				}
			}

			//No Channel
			return null;
		}
	}

	/// <summary>
	/// TCPIP Listener Configuration
	/// </summary>
	public class TCPIPListenerConfiguration
	{
		/// <summary>
		/// Address to Listen
		/// Default localhost
		/// "" for outside network
		/// </summary>
		public string Address { get; set; }

		/// <summary>
		/// Port to Listen
		/// Default 8009
		/// </summary>
		public int ListenPort { get; set; }

		/// <summary>
		/// Enabled to listen incoming connections
		/// from inside or outside.
		/// </summary>
		public bool Enabled { get; set; }
		
		/// <summary>
		/// Recognize any plant trying to connect
		/// ignoring ID request once connected.
		/// </summary>
		public bool RecognizeAnyPlant { get; set; }

		/// <summary>
		/// ID Match Request for new connections.
		/// </summary>
		[XmlArray("Requests")]
        [XmlArrayItem("Request", typeof(string))]
        public List<string> IDMatchRequests { get; set; }

		/// <summary>
		/// Constructor
		/// </summary>
		public TCPIPListenerConfiguration()
		{
			Address = "localhost";
			ListenPort = 8009;
			Enabled = true;
			RecognizeAnyPlant = false;
			IDMatchRequests = new List<string>();
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="listenhost">Address To Listen, default localhost or ""</param>
		/// <param name="listenport">TCPIP Port To Listen</param>
		/// <param name="IDmatchrequest">ID Match Request String hex encoded</param>
		public TCPIPListenerConfiguration(string listenhost, int listenport, string IDmatchrequest) 
		{
			Address = listenhost;
			Enabled = true;
			ListenPort = listenport;
			RecognizeAnyPlant = false;
			IDMatchRequests = new List<string>();
			IDMatchRequests.Add(IDmatchrequest);
		}
	}

	/// <summary>
	/// Generic Channel Configuration
	/// </summary>
	public abstract class ChannelConfiguration
	{
		/// <summary>
		/// Name of channel
		/// Note: Cannot contain spaces
		/// </summary>
		public string Name { get; set; }
		/// <summary>
		/// Black List Mode of Channel.
		/// If Channel has problems locked it used
		/// for a while.
		/// </summary>
		public bool BlackListMode { get; set; }
		/// <summary>
		/// Number of Communication Responses
		/// without Error for removing channel
		/// from Black List and put it in service.
		/// Default is 2.
		/// </summary>
		public int BlackListResponses { get; set; }
		/// <summary>
		/// TryAgain Time Milliseconds for reconnect channel in Black List Mode.
		/// Default is 20 seconds.
		/// Note: for sockets if ever communication fails, connection
		/// could restablish imediately.
		/// </summary>
		public int BlackListTryAgain { get; set; }
		/// <summary>
		/// Number of communication Timeouts allowed.
		/// 0 not allowed. 1 Default
		/// </summary>
		public int TimeoutResponses { get; set; }
		/// <summary>
		/// Receive timeout in ms.
		/// if device not responds
		/// </summary>
		public int ReceiveTimeout { get; set; }
		/// <summary>
		/// Channel Speed
		/// Used for lenght communication protection
		/// </summary>
		public double SpeedRatio { get; set; }
		/// <summary>
		/// Specific Parameters for Sending Protocol
		/// Use * for default parameters
		/// </summary>
		public string ProtocolsParameters { get; set; }
		/// <summary>
		/// Enabled channel
		/// </summary>
		public bool Enabled { get; set; }
		/// <summary>
		/// Returns Name of Channel
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return Name;
		}
	}

	/// <summary>
	/// Serial Channel Configuration
	/// </summary>
	public class SerialChannelConfiguration : ChannelConfiguration
	{
		/// <summary>
		/// Serial Port Name "COM1" "COM256" etc
		/// </summary>
		public string PortName { get; set; }
		/// <summary>
		/// Serial Port Baudrate 
		/// Default 9600
		/// </summary>
		public int BaudRate { get; set; }
		/// <summary>
		/// Serial Port DataBits
		/// Default 8
		/// </summary>
		public int DataBits { get; set; }
		/// <summary>
		/// Serial Parity
		/// None by default
		/// </summary>
		public Parity Parity { get; set; }
		/// <summary>
		/// Serial StopBit
		/// 1 by default
		/// </summary>
		public StopBits StopBits { get; set; }
		/// <summary>
		/// Serial Write Timeout in ms
		/// Default 500
		/// </summary>
		public int WriteTimeout { get; set; }
		/// <summary>
		/// Serial ReadTimeout in ms
		/// Default 500
		/// </summary>
		public int ReadTimeout { get; set; }
		/// <summary>
		/// Set if port use a modem.
		/// </summary>
		public bool Modem { get; set; }
		/// <summary>
		/// Init string for modem ie: AT&F
		/// </summary>
		public string ModemSettings { get; set; }
		/// <summary>
		/// Phone Number for modem to dial
		/// Only numbers and comas 123,456
		/// </summary>
		public string PhoneNumber { get; set; }

		/// <summary>
		/// Returns SerialChannel as Name (portname) for a ToString()
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			if (Modem == true)
			{
				return this.Name + " (" + PortName + " " + PhoneNumber + ")";
			}

			//Use Port Name
			return this.Name + " (" + PortName + ")";
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public SerialChannelConfiguration()
		{
			BlackListMode = true;
			BlackListTryAgain = 20000;
			BlackListResponses = 2;
			SpeedRatio = 1;
			ReadTimeout = 1000;
			ReceiveTimeout = 1000;
			TimeoutResponses = 1;
			ProtocolsParameters = "";
			Enabled = true;

			//Default Name and Port Configuration
			Name = "CH0_";//Write name of channel
			PortName = "COM1";
			BaudRate = 9600;
			DataBits = 8;
			Parity = Parity.None;
			StopBits = StopBits.One;
			ReadTimeout = 500;
			WriteTimeout = 500;
			Modem = false;
			ModemSettings = "";
			PhoneNumber = "";
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="name">Channel name</param>
		/// <param name="portName">PortName "COM1"</param>
		/// <param name="baudRate">BaudRate 9600</param>
		/// <param name="dataBits">DataBits 8</param>
		/// <param name="parity">Parity.None, Parity.Even, Parity.Odd</param>
		/// <param name="stopBits">StopBits.One, StopBits.Two</param>
		/// <param name="readTimeout">Timeout ms for read 1000</param>
		/// <param name="writeTimeout">Timeout ms for write 1000</param>
		public SerialChannelConfiguration(string name, string portName, int baudRate, int dataBits, Parity parity, StopBits stopBits, int readTimeout, int writeTimeout)
		{
			ProtocolsParameters = "";
			BlackListMode = true;
			BlackListTryAgain = 20000;
			BlackListResponses = 2;
			SpeedRatio = 1;
			ReceiveTimeout = 4000;
			TimeoutResponses = 1;

			//Write name of channel
			Name = name;
			PortName = portName;
			BaudRate = baudRate;
			DataBits = dataBits;
			Parity = parity;
			StopBits = stopBits;
			ReadTimeout = readTimeout;
			WriteTimeout = writeTimeout;
			Modem = false;
			ModemSettings = "";
			PhoneNumber = "";
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="name">Channel name</param>
		/// <param name="phonenumber">Phone number to dial</param>
		/// <param name="modemSettings">Modem init string</param>
		/// <param name="portName">PortName "COM1"</param>
		/// <param name="baudRate">BaudRate 9600</param>
		/// <param name="dataBits">DataBits 8</param>
		/// <param name="parity">Parity.None, Parity.Even, Parity.Odd</param>
		/// <param name="stopBits">StopBits.One, StopBits.Two</param>
		/// <param name="readTimeout">Timeout ms for read 1000</param>
		/// <param name="writeTimeout">Timeout ms for write 1000</param>
		public SerialChannelConfiguration(string name, string phonenumber, string modemSettings, string portName, int baudRate, int dataBits, Parity parity, StopBits stopBits, int readTimeout, int writeTimeout)
		{
			BlackListMode = true;
			BlackListTryAgain = 20000;
			BlackListResponses = 2;
			SpeedRatio = 1;
			ReceiveTimeout = 4000;
			TimeoutResponses = 1;

			//Write Parameters
			Name = name;
			PortName = portName;
			BaudRate = baudRate;
			DataBits = dataBits;
			Parity = parity;
			StopBits = stopBits;
			ReadTimeout = readTimeout;
			WriteTimeout = writeTimeout;
			Modem = false;
			ModemSettings = modemSettings;
			PhoneNumber = phonenumber;
		}
	}

	/// <summary>
	/// TCP Channel Configuration
	/// </summary>
	public class TCPChannelConfiguration : ChannelConfiguration
	{
		/// <summary>
		/// Host Name returns IP too
		/// </summary>
		public string Address { get; set; }
		/// <summary>
		/// Port to connect default 4000
		/// </summary>
		public int Port { get; set; }
		/// <summary>
		/// Set if this tcpip is working as a client.
		/// </summary>
		public bool Client { get; set; }
		/// <summary>
		/// ID Match Response for client connections
		/// </summary>
		public string IDMatchResponse { get; set; }

		/// <summary>
		/// Constructor
		/// </summary>
		public TCPChannelConfiguration()
		{
			BlackListMode = false;
			BlackListTryAgain = 20000;
			BlackListResponses = 2;
			SpeedRatio = 1;
			ReceiveTimeout = 10000;
			TimeoutResponses = 1;
			ProtocolsParameters = "";

			//Name of channel
			Name = "CH0_";
			Client = false;
			Address = "localhost";
			Enabled = true;
			Port = 4000;
			//Default Version 1
			Byte[] temp = IOChannel.CreateProtocolResponse(Protocols.Protocols.EZ80_MODBUS, 1, "ABCD");
			IDMatchResponse = BitConverter.ToString(temp);
		}

		/// <summary>
		/// Returns TCPIP as Name (address:port) for a ToString()
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			if (Client == true)
			{
				return this.Name + " (" + Address + ":" + Port.ToString() + " " + IDMatchResponse + ")";
			}

			//Use Address and Port
			return this.Name + " (" + Address + ":" + Port.ToString() + ")";
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public TCPChannelConfiguration(string name, string host, int port)
		{
			BlackListMode = true;
			BlackListTryAgain = 20000;
			BlackListResponses = 2;
			SpeedRatio = 1;
			ReceiveTimeout = 4000;
			TimeoutResponses = 1;
			ProtocolsParameters = "";

			//Write name of channel
			Name = name;
			Client = false;
			Address = host;
			Port = port;
			IDMatchResponse = "";
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public TCPChannelConfiguration(string name, string IPListener, int portListener, string IDmatchresponse)
		{
			BlackListMode = true;
			BlackListTryAgain = 20000;
			BlackListResponses = 2;
			SpeedRatio = 1;
			ReceiveTimeout = 4000;
			TimeoutResponses = 1;

			//Write name of channel
			Name = name;
			Client = true;
			Address = IPListener;
			Port = portListener;
			IDMatchResponse = IDmatchresponse;
		}
	}

	/// <summary>
	/// UDP Channel Configuration
	/// </summary>
	public class UDPChannelConfiguration : ChannelConfiguration
	{
		/// <summary>
		/// Default address to send datagrams
		/// </summary>
		public string DefaultHost { get; set; }
		/// <summary>
		/// UDP Port to Bind for listening...
		/// </summary>
		public int ListenPort { get; set; }
		/// <summary>
		/// UDP Source Routing Table
		/// For hexa dump traces.
		/// </summary>
		[XmlArray("RoutingTable")]
        [XmlArrayItem("Route", typeof(string))]
		public List<string> RoutingTable { get; set; }

		/// <summary>
		/// Constructor
		/// </summary>
		public UDPChannelConfiguration()
		{
			BlackListMode = false;
			BlackListTryAgain = 20000;
			BlackListResponses = 2;
			SpeedRatio = 1;
			ReceiveTimeout = 10000;
			TimeoutResponses = 1;
			ProtocolsParameters = "";

			//Name of channel
			Name = "CH0_";
			Enabled = true;
		}
	}

	/// <summary>
	/// IOVirtual Channel Configuration
	/// </summary>
	public class IOVirtualChannelConfiguration : ChannelConfiguration
	{
		/// <summary>
		/// Source definition of virtual data.
		/// </summary>
		public string Source { get; set; }

		/// <summary>
		/// Persistent memory enabled persist memory to a file.
		/// false by default.
		/// </summary>
		public bool PersistentMemory { get; set; }

		/// <summary>
		/// If persistent memory is enabled, restore data from a File persistent and later on close program save data to this file.
		/// </summary>
		[XmlIgnore]
		public string PersistentMemoryPath { get; set; }

		/// <summary>
		/// Constructor
		/// </summary>
		public IOVirtualChannelConfiguration()
		{
			Source = "";
			ProtocolsParameters = "";

			//Persistente memory por defecto off
			PersistentMemory = false;

			Enabled = true;
			PersistentMemoryPath = "";
		}

		internal void SetPersistentPath(string persistentpath)
		{
			PersistentMemoryPath = persistentpath;
		}
	}

	/// <summary>
	/// Bacnet Channel Configuration
	/// </summary>
	public class BacnetChannelConfiguration : ChannelConfiguration
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public BacnetChannelConfiguration()
		{
			
		}
	}
}
