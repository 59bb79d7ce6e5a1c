/*
 * Holds startup options (auto login, reboot schedule, touch screen, opening the synoptic, starting
 * the local agent, language) and stores them with the framework XmlSerializer, not the
 * attribute-driven XMLSerializer. Every public read/write property is written except FirstLaunch.
 * On Load, XmlSerializer runs the parameterless constructor first, so properties missing from the
 * file keep the defaults set there.
 */
using System;
using SelriVo.Serialization;
using System.Xml.Serialization;
using System.IO;

namespace SelriVo.Serialization
{
    public class StartUpConfiguration
    {
        #region Properties

        public bool Autologin
        {
            get;
            set;
        }

        public string Reboot
        {
            get;
            set;
        }

        public bool TouchScreen
        {
            get;
            set;
        }

        public bool OpenSynoptic
        {
            get;
            set;
        }

        /// <summary>
        /// XmlIgnore keeps this property out of the file, so it lives only in memory and is false
        /// after every Load.
        /// </summary>
        [XmlIgnore]
        public bool FirstLaunch
        {
            get;
            set;
        }        
        public bool StartLocalAgent
        {
            get;
            set;
        }

        #endregion

        public string Language
        {
            get;
            set;
        }

        public StartUpConfiguration()
        {
            Autologin = false;            
            OpenSynoptic = false;
            StartLocalAgent = true;
            // Reboot is kept as plain text, and nothing in this class parses it.
            Reboot = "EVERYDAY 03:00";
            Language = "it-IT";
        }

        public static StartUpConfiguration Load(string filename)
        {
            FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer x = new XmlSerializer(typeof(StartUpConfiguration));
                return x.Deserialize(fs) as StartUpConfiguration;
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
        /// FileMode.Create replaces an existing file. The stream is closed in finally even when
        /// serialization throws.
        /// </summary>
        public static void Save(string filename, StartUpConfiguration startupconfiguration)
        {
            FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer x = new XmlSerializer(startupconfiguration.GetType());
                x.Serialize(fs, startupconfiguration);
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
        /// Wraps the static Save and reports any failure as false instead of an exception.
        /// </summary>
        public bool Save(string filename)
        {
            try
            {
                StartUpConfiguration.Save(filename, this);
                return true;
            }
            catch
            {
                return false;
            }
        }

    }
}
