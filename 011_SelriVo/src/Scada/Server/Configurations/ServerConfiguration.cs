/*
 * Holds the addresses of the server's endpoints, each with an enable flag, and the address strings
 * that clients see for each network interface. It saves and loads them as XML the same way the
 * plant configuration does. The constructor fills in localhost addresses on separate ports.
 * XmlSerializer creates the object with that constructor and overwrites only the elements present
 * in the file, so any element missing from a loaded file keeps its default. There is no instance
 * Save that returns a bool here, so callers of both static methods must handle the exceptions they
 * pass on.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace Scada.Server.Configurations
{
    public class ServerConfiguration
    {
        public string WebEndPoint { get; set; }
        public bool WebEndPointEnable { get; set; }

        public string MobileEndPoint { get; set; }
        public bool MobileEndPointEnable { get; set; }

        public string ConfigurationEndPoint { get; set; }
        public bool ConfigurationEndPointEnable { get; set; }

        public string WebServerEndPoint { get; set; }

        public string AgentEndPoint { get; set; }
        public bool AgentEndPointEnable { get; set; }
        /// <summary>
        /// This flag belongs to WebServerEndPoint, even though it is declared among the agent
        /// members.
        /// </summary>
        public bool WebServerEndPointEnable { get; set; }

        public string AngularServerEndPoint { get; set; }
        public bool AngularServerEndPointEnable { get; set; }
        public string AngularServerSSLEndPoint { get; set; }
        public bool AngularServerSSLEndPointEnable { get; set; }


        //Stringa completa o parziale che sostituisce il contenuto di @web:EndPoint
        //nel caso siano utilizzabili più servizi
        public string WebServerEndPointViewFromClientEthDefault { get; set; }
        /// <summary>
        /// The constructor leaves the three numbered interface variants and the default variant
        /// empty. Only the localhost variant gets an address.
        /// </summary>
        public string WebServerEndPointViewFromClientEth1 { get; set; }
        public string WebServerEndPointViewFromClientEth2 { get; set; }
        public string WebServerEndPointViewFromClientEth3 { get; set; }
        public string WebServerEndPointViewFromClientLocalhost { get; set; }

        /// <summary>
        /// The constructor never assigns these web-service variants, so they stay null unless the
        /// file supplies them. XmlSerializer omits null strings when saving, so they are also
        /// missing from a file written from defaults.
        /// </summary>
        public string WebServiceEndPointViewFromClientEthDefault { get; set; }
        public string WebServiceEndPointViewFromClientEth1 { get; set; }
        public string WebServiceEndPointViewFromClientEth2 { get; set; }
        public string WebServiceEndPointViewFromClientEth3 { get; set; }
        public string WebServiceEndPointViewFromClientLocalhost{ get; set; }

        public ServerConfiguration()
        {
            WebEndPoint = "http://localhost:9000/SelriVo.Server";
            MobileEndPoint = "http://localhost:9001/SelriVo.MobileServer"; 
            WebServerEndPoint = "http://localhost:9008/SelriVo.WebServer";
            ConfigurationEndPoint = "http://localhost:9005/SelriVo.ConfigurationServer";
            AngularServerEndPoint = "http://localhost:9006/SelriVo.AngularServer";
            AgentEndPoint = "http://localhost:9999/SelriVo.Agent";
            // Every enable flag defaults to true except AngularServerSSLEndPointEnable, which is
            // set false further down.
            AgentEndPointEnable = true;
            AngularServerSSLEndPoint = "http://localhost:9007/SelriVo.AngularServer";

            WebServerEndPointViewFromClientEthDefault = "";
            WebServerEndPointViewFromClientEth1 = "";
            WebServerEndPointViewFromClientEth2 = "";
            WebServerEndPointViewFromClientEth3 = "";
            WebServerEndPointViewFromClientLocalhost = "http://localhost:9008";

            WebEndPointEnable = true;
            MobileEndPointEnable = true;
            WebServerEndPointEnable = true;
            ConfigurationEndPointEnable = true;
            AngularServerEndPointEnable = true;
            AngularServerSSLEndPointEnable = false;
        }

        /// <summary>
        /// Opens the file read-only and deserializes through a reader that refuses DTDs and
        /// resolves nothing external. A missing file, malformed XML or a different root element
        /// ends in an exception for the caller.
        /// </summary>
        public static ServerConfiguration Load(string filename)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer ser = new XmlSerializer(typeof(ServerConfiguration));
                XmlReader reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null });
                return ser.Deserialize(reader) as ServerConfiguration;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
        /// <summary>
        /// FileMode.Create truncates an existing file before serialization starts. A null argument
        /// fails at GetType after the file has already been created or emptied.
        /// </summary>
        public static void Save(string filename, ServerConfiguration serverconfiguration)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer ser = new XmlSerializer(serverconfiguration.GetType());
                ser.Serialize(stream, serverconfiguration);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
    }
}
