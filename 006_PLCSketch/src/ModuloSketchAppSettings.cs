/*
 * Stores the update-check preferences and reads and writes them as XML through XmlSerializer;
 * App.Main loads them from Settings.xml and writes a default instance when loading fails.
 */
using System;
using System.Windows;
using System.Xml.Serialization;
using System.IO;

namespace PLCSketch
{
    public class ModuloSketchAppSettings
    {
        #region Properties

        public DateTime LastUpdateCheck { get; set; }

        public bool CheckUpdate { get; set; }

        #endregion

        #region Costructors

        /// <summary>
        /// Defaults for a first run: update checks are on, and DateTime.MinValue is the last check
        /// time.
        /// </summary>
        public ModuloSketchAppSettings()
        {
            LastUpdateCheck = DateTime.MinValue;
            CheckUpdate = true;
        }

        #endregion

        #region Methods

        #region Serialization

        /// <summary>
        /// Opens the file read-only and deserializes it. A missing file or invalid XML is rethrown
        /// to the caller, and the stream is closed in every case.
        /// </summary>
        public static ModuloSketchAppSettings Load(string filename)
        {
            System.IO.FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer xs = new XmlSerializer(typeof(ModuloSketchAppSettings));
                return xs.Deserialize(fs) as ModuloSketchAppSettings;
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
        /// FileMode.Create truncates any existing file, and the serializer uses the runtime type of
        /// the object passed in. The folder must already exist; App.Main creates it before calling.
        /// </summary>
        public static void Save(string filename, ModuloSketchAppSettings ModuloSketchAppSettings)
        {
            System.IO.FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer xs = new XmlSerializer(ModuloSketchAppSettings.GetType());
                xs.Serialize(fs, ModuloSketchAppSettings);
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

     
        #endregion

        #endregion
    }
}
