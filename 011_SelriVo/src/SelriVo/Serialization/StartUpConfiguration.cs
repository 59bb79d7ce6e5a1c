/*
 * Start-up options stored as XML, with defaults set in the constructor. XmlSerializer constructs
 * the object before reading, so an element missing from the file keeps its constructor default.
 * Load and the static Save close the stream in finally and rethrow errors, while the instance Save
 * turns any exception into false.
 */
using System;
using System.IO;
using System.Xml.Serialization;

namespace SelriVo.Serialization
{
    public class StartUpConfiguration
    {
        
        public bool Autologin { get; set; }

        public string Reboot { get; set; }

        public bool TouchScreen { get; set; }

        public bool OpenSynoptic { get; set; }

        /// <summary>
        /// XmlIgnore keeps FirstLaunch out of the file, so after Load it is false until code sets
        /// it.
        /// </summary>
        [XmlIgnore()]
        public bool FirstLaunch { get; set; }

        public bool StartLocalAgent { get; set; }

        public string Language { get; set; }

        public StartUpConfiguration()
        {
            Autologin = false;
            OpenSynoptic = false;
            StartLocalAgent = true;
            // Reboot is stored as text and is not parsed in this class.
            Reboot = "EVERYDAY 03:00";
            Language = "it-IT";
        }

        public static StartUpConfiguration Load(string filename)
        {
            FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);

                XmlSerializer deserializer = new XmlSerializer(typeof(StartUpConfiguration));

                return deserializer.Deserialize(fs) as StartUpConfiguration;

            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        /// <summary>
        /// Takes the file name first, the reverse of the argument order used by the Save methods of
        /// the other settings classes.
        /// </summary>
        public static void Save(string filename, StartUpConfiguration startupconfiguration)
        {
            FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);

                XmlSerializer serializer = new XmlSerializer(startupconfiguration.GetType());

                serializer.Serialize(fs, startupconfiguration);
            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }

        }

        /// <summary>
        /// Returns false instead of throwing when the file cannot be written or serialization
        /// fails.
        /// </summary>
        public bool Save(string filename)
        {
            try
            {
                Save(filename, this);
            }
            catch
            {
                return false;
            }

            return true;
        }
    }
}
