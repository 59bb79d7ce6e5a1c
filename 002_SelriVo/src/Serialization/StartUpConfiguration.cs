using System;
using System.Xml.Serialization;
using System.IO;

namespace SelriVo.Serialization
{
    /// <summary>
    /// Settings stored in startup.xml through XmlSerializer; public read/write properties are
    /// serialized except those marked XmlIgnore.
    /// </summary>
    public class StartUpConfiguration
    {
        /// <summary>
        /// Indica se SelriVo deve provvedere ad un autologin al suo avvio
        /// </summary>
        public bool Autologin { get; set; }
        /// <summary>
        /// Contiene la stringa che indica il Reboot
        /// </summary>
        public string Reboot { get; set; }
        /// <summary>
        /// Indica se SelriVo deve abilitare la gestione del multitouch
        /// </summary>
        public bool TouchScreen { get; set; }
        /// <summary>
        /// Indica se SelriVo deve aprire direttamente la sezione Synoptic scavalcando il login
        /// </summary>
        public bool OpenSynoptic { get; set; }
        /// <summary>
        /// Indica se è il primo avvio della macchina (non serializzato)
        /// </summary>
        [XmlIgnore]
        public bool FirstLaunch { get; set; }
        /// <summary>
        /// Indica se deve lanciare l'agent
        /// </summary>
        public bool StartLocalAgent { get; set; }
        /// <summary>
        /// Indica il linguaggio del runtime
        /// </summary>
        public string Language { get; set; }

        /// <summary>
        /// These defaults apply to elements missing from the XML, because the deserializer builds
        /// the object with this constructor before setting values.
        /// </summary>
        public StartUpConfiguration()
        {
            this.Autologin = false;
            this.OpenSynoptic = false;
            this.StartLocalAgent = true;
            this.Reboot = "EVERYDAY 03:00";
            this.Language = "it-IT";
        }
        public static StartUpConfiguration Load(string filename)
        {
            FileStream fsread = null;
            try
            {
                fsread = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer deserializer = new XmlSerializer(typeof(StartUpConfiguration));
                // The result is null if the root element deserializes to another type.
                return deserializer.Deserialize(fsread) as StartUpConfiguration;
            }
            catch (Exception ex)
            {
                // Rethrowing this way resets the exception's stack trace to this line.
                throw ex;
            }
            finally
            {
                if (fsread != null)
                    fsread.Close();
            }
        }
        public static void Save(string filename,StartUpConfiguration startupconfiguration)
        {
            FileStream fswrite = null;
            try
            {
                // FileMode.Create truncates an existing file before anything is written, so a
                // failed Serialize leaves it empty or partial.
                fswrite = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer serializer = new XmlSerializer((startupconfiguration.GetType()));
                serializer.Serialize(fswrite, startupconfiguration);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (fswrite != null)
                    fswrite.Close();
            }
        }
        /// <summary>
        /// Same as the static Save, but reports failure as false and drops the exception.
        /// </summary>
        public bool Save(string filename)
        {
            try
            {
                StartUpConfiguration.Save(filename, this);
            }
            catch 
            {
                return false;
            }
            return true;
        }
    }
    
}
