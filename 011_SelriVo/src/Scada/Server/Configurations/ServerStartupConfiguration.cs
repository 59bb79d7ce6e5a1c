using System;
using System.Xml.Serialization;
using System.IO;
using SelriVo;

namespace Scada.Server.Configurations
{
    /// <summary>
    /// Holds server start-up settings. A missing or unreadable file is replaced by defaults.
    /// </summary>
    public class ServerStartupConfiguration
    {
        public int ServiceStartupDelaySeconds { get; set; }
        public ServerStartupConfiguration()
        {
            // The default delay of 10 s applies whenever the file is missing or cannot be read.
            ServiceStartupDelaySeconds = 10;
        }

        public static ServerStartupConfiguration Load(string filename)
        {
            FileStream f = null;
            try
            {
                f = new FileStream(filename, FileMode.Open, FileAccess.Read);
                System.Xml.Serialization.XmlSerializer xs =
                    new System.Xml.Serialization.XmlSerializer(typeof(ServerStartupConfiguration));
                return xs.Deserialize(f) as ServerStartupConfiguration;
            }
            catch (Exception)
            {
                ServerStartupConfiguration result = new ServerStartupConfiguration();
                Save(filename, result);
                return result;
            }
            finally
            {
                if (f != null)
                    f.Close();
            }
        }
        public static void Save(string filename, ServerStartupConfiguration serverconfiguration)
        {
            FileStream f = null;
            try
            {
                f = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer xs =
                    new XmlSerializer(serverconfiguration.GetType());
                xs.Serialize(f, serverconfiguration);
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                if (f != null)
                    f.Close();
            }
        }
        
    }
}
