using System;
using System.IO;
using System.Xml.Serialization;
using System.Text;

namespace Scada.Server.Configurations
{
    /// <summary>
    /// Classe que contem as configurações básicas de inicialização do ECAP
    /// </summary>
    public class StartUpConfiguration
    {
        private bool autologin;
        /// <summary>
        /// Propriedade que informa se o ServerSE fará o login automaticamente no ECAP
        /// </summary>
        public bool Autologin
        {
            get { return autologin; }
            set { autologin = value; }
        }

        private string reboot;
        /// <summary>
        /// Propriedade que informa o agendamento do Reboot automatico do ECAP
        /// </summary>
        public string Reboot
        {
            get { return reboot; }
            set { reboot = value; }
        }

        private string serviceaddress;
        /// <summary>
        /// Endereço do serviço do ECAP
        /// </summary>
        public string ServiceAddress
        {
            get { return serviceaddress; }
            set { serviceaddress = value; }
        }

        private bool touchscreen;
        /// <summary>
        /// Propriedade que informa se o eCAP utilizará tela touchscreen
        /// </summary>
        public bool TouchScreen
        {
            get { return touchscreen; }
            set { touchscreen = value; }
        }

        /// <summary>
        /// FirstLaunch is marked XmlIgnore, so it is never written by Save nor read by Load; after
        /// Load it keeps the default false until code sets it.
        /// </summary>
        private bool firstlaunch;
        /// <summary>
        /// Propriedade que indica se o aplicativo ECAP está iniciando pela primeira vez após as configurações serem carregadas
        /// </summary>
        [XmlIgnore]
        public bool FirstLaunch
        {
            get { return firstlaunch; }
            set { firstlaunch = value; }
        }

        private bool startlocalagent;
        /// <summary>
        /// Propriedade que indica se o ECAP deverá abrir o agente SEAG automaticamente
        /// </summary>
        public bool StartLocalAgent
        {
            get { return startlocalagent; }
            set { startlocalagent = value; }
        }

        /// <summary>
        /// Construtor padrão
        /// </summary>
        public StartUpConfiguration()
        {
            // These defaults stand for any element missing from the XML, because XmlSerializer
            // calls this constructor before applying the elements it finds; TouchScreen is left
            // false.
            this.Autologin = false;
            this.StartLocalAgent = true;
            // The reboot schedule is kept as free text here; its format is only checked by
            // whatever consumes it.
            this.Reboot = "EVERYDAY 03:00";
            this.ServiceAddress = "http://localhost:9000/SelriVo.Server";
        }

        /// <summary>
        /// Carrega as configurações de um arquivo
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static StartUpConfiguration Load(string filename)
        {
            FileStream fs = null;

            try
            {
                // A missing file or unreadable path raises from here and is rethrown to the
                // caller; Load never returns a default configuration on failure.
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);

                XmlSerializer xmlserializer = new XmlSerializer(typeof(StartUpConfiguration));

                // The "as" cast yields null rather than throwing if the result is not a
                // StartUpConfiguration, so callers can receive null.
                return xmlserializer.Deserialize(fs) as StartUpConfiguration;
            }
            catch (Exception ex)
            {
                // Rethrowing with "throw ex" resets the stack trace to this method, hiding where
                // inside the serializer the failure began.
                throw ex;
            }
            finally
            {
                // Closing in finally releases the file handle even when deserialization fails.
                if (fs != null) fs.Close();
            }
        }

        /// <summary>
        /// Carrega as configurações de um texto
        /// </summary>
        /// <param name="xml"></param>
        /// <returns></returns>
        public static StartUpConfiguration LoadFromString(string xml)
        {
            MemoryStream fs = null;
            try
            {
                // The text is encoded as UTF-8 bytes; an XML declaration naming another encoding
                // could make the reader decode these bytes differently. A null xml throws here.
                fs = new MemoryStream(Encoding.UTF8.GetBytes(xml));
                XmlSerializer xmlserializer = new XmlSerializer(typeof(StartUpConfiguration));

                return xmlserializer.Deserialize(fs) as StartUpConfiguration;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        /// <summary>
        /// Grava as configurações em um arquivo
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="startupconfiguration"></param>
        public static void Save(string filename, StartUpConfiguration startupconfiguration)
        {
            FileStream fs = null;
            try
            {
                // FileMode.Create truncates an existing file before serializing, so a failure
                // during Serialize leaves a partial or empty file behind.
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);

                // GetType() serializes the runtime type, so a derived instance produces a
                // different root element than Load expects; a null argument throws here.
                XmlSerializer serializer = new XmlSerializer(startupconfiguration.GetType());
                serializer.Serialize(fs, startupconfiguration);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (fs != null) fs.Close();
            }
        }

        /// <summary>
        /// Grava as configurações em um arquivo e retorna True caso seja gravado com sucesso
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public bool Save(string filename)
        {
            try
            {
                Save(filename, this);
            }
            catch
            {
                // Every exception, including a null filename or access denial, is reduced to
                // false; use the static overload to see the cause.
                return false;
            }

            return true;
        }
    }
}
