using System;
using System.IO;
using System.Xml.Serialization;

namespace Scada.Server.Configurations
{
    /// <summary>
    /// Saved and loaded as XML by XmlSerializer, so the type must stay public with a public
    /// parameterless constructor, and public field and property names become element names in the
    /// file.
    /// </summary>
    public class PlantConfiguration
    {
        /// <summary>
        /// Configurazione Sincronizzazioni
        /// </summary>
        public System.Collections.Generic.List<string> SchedulersGroup = null;

        /// <summary>
        /// Configurazione Menu Apri Sinottico
        /// </summary>
        public bool ShowSynopticsMenu { get; set; }

        /// <summary>
        /// Barra Sinottici in basso
        /// </summary>
        public bool ShowBottomSynopticsBar { get; set; }

        /// <summary>
        /// Desktop a schermo intero
        /// </summary>
        public bool FullScreenDesktop { get; set; }

        /// <summary>
        /// Finestre Ridimensionabili
        /// </summary>
        public bool ResizableWindows { get; set; }

        /// <summary>
        /// Nascondi automaticamente le Docked Window in modalità massimizzata
        /// </summary>
        public bool HideDockBarsMaximizedMode { get; set; }

        /// <summary>
        /// Apri Sinottico Home all'avvio
        /// </summary>
        public bool OpenHomeSynoptic { get; set; }

        /// <summary>
        /// These defaults apply to any setting absent from the loaded file, since the serializer
        /// runs this constructor before reading elements.
        /// </summary>
        public PlantConfiguration()
        {
            this.ShowSynopticsMenu      = true;
            this.ShowBottomSynopticsBar = true;
            this.ResizableWindows       = true;
            this.FullScreenDesktop      = false;
            this.OpenHomeSynoptic       = false;
            this.HideDockBarsMaximizedMode = true;
            // Starts empty rather than null so callers can add groups without a null check; a file
            // with no groups keeps the list empty.
            this.SchedulersGroup        = new System.Collections.Generic.List<string>();
        }
        
        /// <summary>
        /// Load PlantConfiguration from Filesystem
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static PlantConfiguration Load(string filename)
        {
            FileStream fs=null;

            try
            {
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer ser = new XmlSerializer(typeof(PlantConfiguration));
                // A root element of another type throws rather than returning null, so the cast
                // yields null only in unusual cases.
                return ser.Deserialize(fs) as PlantConfiguration;
            }
            catch (Exception Ex)
            {
                // Rethrowing this way resets the stack trace to this line.
                throw Ex;
            }
            finally
            {
                // Closes the file even when deserialization fails, so it is not left locked.
                if (fs != null)
                    fs.Close();
            }
        }

        /// <summary>
        /// Save PlantConfiguration to filesystem
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="PlantConfiguration"></param>
        public static void Save(string filename, PlantConfiguration PlantConfiguration)
        {
            FileStream fs = null;
            
            try
            {
                // FileMode.Create truncates an existing file, so a failure mid-write leaves it
                // incomplete.
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
                // Uses the runtime type, so a derived instance serializes with its own shape.
                XmlSerializer ser = new XmlSerializer(PlantConfiguration.GetType());
                ser.Serialize(fs, PlantConfiguration);
                return;
            }
            catch (Exception Ex)
            {
                throw Ex;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        /// <summary>
        /// Save this PlantConfiguration to filesystem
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
                // Any failure, including a null filename or denied access, is reported only as
                // false.
                return false;
            }

            return true;
        }
    }
}
