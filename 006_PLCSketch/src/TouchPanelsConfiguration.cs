/*
 * Holds the operator touch panel settings and moves them to and from XML files with XmlSerializer.
 * TouchPanelsConfiguration is the root document, a list of OperatorTouchPanel entries that Load
 * reads and Save writes. Each panel carries display, communication, serial, three TCP channel and
 * WiFi options, with defaults set in its constructor, and copies itself by an XML round trip.
 * OperatorTouchPanelStartupConfiguration repeats a subset of those options as properties and
 * writes them to its own XML file.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing.Design;
using System;
using System.IO;
using System.Xml.Serialization;
using System.ComponentModel;

namespace PLCSketch
{
    /// <summary>
    /// XML root for the panel list. The parameterless constructor lets XmlSerializer create it, and
    /// Panels starts empty rather than null.
    /// </summary>
    public class TouchPanelsConfiguration
    {
        public List<OperatorTouchPanel> Panels;

        public TouchPanelsConfiguration()
        {
            this.Panels = new List<OperatorTouchPanel>();
        }

        /// <summary>
        /// Opens the file read-only and deserializes one TouchPanelsConfiguration. A missing file,
        /// a read error or malformed XML raises an exception that reaches the caller, and finally
        /// closes the stream on every path.
        /// </summary>
        public static TouchPanelsConfiguration Load(string filename)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(TouchPanelsConfiguration));
                return xmlSerializer.Deserialize(stream) as TouchPanelsConfiguration;
            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
        }

        /// <summary>
        /// FileMode.Create truncates an existing file, so the old contents are gone as soon as the
        /// stream opens; a null saveobject then fails at GetType and leaves the file empty.
        /// </summary>
        public static void Save(string filename, TouchPanelsConfiguration saveobject)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                // Uses the runtime type, so an instance of a derived class is written with that
                // class's members.
                XmlSerializer xmlSerializer = new XmlSerializer(saveobject.GetType());
                

                xmlSerializer.Serialize(stream, saveobject);
            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
        }
    }

    /// <summary>
    /// Settings for one touch panel. XmlSerializer writes every public field and the Language
    /// property, and both file storage and Clone depend on that. The Browsable attributes attach
    /// three strings to each member except ExportSynoptics.
    /// </summary>
    public class OperatorTouchPanel:ICloneable
    {
        [PLCSketch.Controls.Browsable("Nome", "Nome del pannello.", "Generale")]
        public string Name;

        [PLCSketch.Controls.Browsable("IP", "Indirizzo IP del pannello la porta TCP di comunicazione è la 7999.", "Generale")]
        public string IP;

        /// <summary>
        /// The only member written as a property; XmlSerializer handles it like the public fields.
        /// </summary>
        [PLCSketch.Controls.Browsable("Lingua", "Lingua in cui sarà tradotto il menù del pannello.", "Generale")]
        public Languages Language { get; set; }

        [PLCSketch.Controls.Browsable("Autologin", "Non visualizza il login", "Aspetto")]
        public bool Autologin;

        [PLCSketch.Controls.Browsable("Sinottico tutto schermo", "Utilizza sinottici a tutto schermo, la risoluzione è 1024x600 altrimenti 1024x500", "Aspetto")]
        public bool FullScreenSynoptic;

        [PLCSketch.Controls.Browsable("Modalità Menu", "All'avvio visualizza il menu altrimenti visualizza il sinottico", "Aspetto")]
        public bool MenuMode;

        [PLCSketch.Controls.Browsable("Mostra Sinottici", "Mostra menu dei sinottici", "Aspetto")]
        public bool ShowSynoptics;

        [PLCSketch.Controls.Browsable("Mostra Storico Allarmi", "Mostra menu storico allarmi", "Aspetto")]
        public bool ShowAlarmsLog;

        [PLCSketch.Controls.Browsable("Mostra Storico Eventi", "Mostra menu storico eventi", "Aspetto")]
        public bool ShowEventsLog;

        [PLCSketch.Controls.Browsable("Mostra Allarmi", "Mostra menu allarmi", "Aspetto")]
        public bool ShowAlarms;

        [PLCSketch.Controls.Browsable("Abilita animazioni", "Abilita animazioni sui sinottici", "Aspetto")]
        public bool EnableAnimations;

        [PLCSketch.Controls.Browsable("Connetti a Wifi", "All'avvio accede ad una rete Wifi specifica", "WiFi")]
        public bool ForceWiFi;

        [PLCSketch.Controls.Browsable("Rete Wifi SSID", "Rete Wifi a cui connettersi", "WiFi")]
        public string WifiNetwork;

        [PLCSketch.Controls.Browsable("Password", "Password rete Wifi a cui connettersi", "WiFi")]
        public string WifiPassword;

        [PLCSketch.Controls.Browsable("Tentativi di rilettura", "Totale dei tentativi di rilettura in caso di errore.", "Comunicazione")]
        public int ReadRetries;

        [PLCSketch.Controls.Browsable("Tentativi di riscrittura", "Totale dei tentativi di riscrittura in caso di errore.", "Comunicazione")]
        public int WriteRetries;

        [PLCSketch.Controls.Browsable("Gestisci collisione", "In caso di errore tra un tentativo e l'altro attende un tempo casuale.", "Comunicazione")]
        public bool Collision;

        [PLCSketch.Controls.Browsable("Velocità", "Aumenta o diminuisce la velocità di aggiornamento rispetto a quanto previsto per i punti. 1 velocità impostata sul punto 2 metà della velocità.", "Comunicazione")]
        public float SpeedRatio;

        [PLCSketch.Controls.Browsable("Scrittura singolo registro", "Nelle scritture in Modbus utilizza la scrittura con singolo registro (6).", "Comunicazione")]
        public bool UseModbusPresetSingleRegister;

        [PLCSketch.Controls.Browsable("Canale RS485 Attivo", "Attiva porta Seriale Master", "Seriale - Canale")]
        public bool SerialEnabled;

        /// <summary>
        /// Marked ReadOnly in its attribute and given a fixed default in the constructor.
        /// </summary>
        [PLCSketch.Controls.Browsable("Impostazione porta seriale", "Impostazione non modificabile", "Seriale - Canale", ReadOnly = true)]
        public string SerialSettings;

        [PLCSketch.Controls.Browsable("Timeout Ricezione", "Timeout in ms di attesa risposta dopo un invio di una richiesta.", "Seriale - Canale")]
        public int SerialReceiveTimeout;

        /// <summary>
        /// Channel numbers are not compared with each other here; the constructor gives the TCP
        /// channels 1, 2 and 3 and leaves SerialChannel at 0.
        /// </summary>
        [PLCSketch.Controls.Browsable("Canale porta Seriale", "Canale seriale 0,1,2,3,....i canali devono essere univoci", "Seriale - Canale")]
        public int SerialChannel;

        [PLCSketch.Controls.Browsable("Canale TCP1 Attivo", "Attiva connessione verso IP", "TCP 1 - Canale")]
        public bool TCP1Enabled;

        [PLCSketch.Controls.Browsable("TCP1 IP", "IP con cui connettersi", "TCP 1 - Canale")]
        public string TCP1IP;

        [PLCSketch.Controls.Browsable("TCP1 Porta", "Porta da 0-65535 con cui connetersi", "TCP 1 - Canale")]
        public int TCP1Port;

        [PLCSketch.Controls.Browsable("Canale TCP1", "Canale TCP 0,1,2,3,....i canali devono essere univoci", "TCP 1 - Canale")]
        public int TCP1Channel;

        [PLCSketch.Controls.Browsable("Canale TCP2 Attivo", "Attiva connessione verso IP", "TCP 2 - Canale")]
        public bool TCP2Enabled;

        [PLCSketch.Controls.Browsable("TCP2 IP", "IP con cui connettersi", "TCP 2 - Canale")]
        public string TCP2IP;

        [PLCSketch.Controls.Browsable("TCP2 Porta", "Porta da 0-65535 con cui connetersi", "TCP 2 - Canale")]
        public int TCP2Port;

        [PLCSketch.Controls.Browsable("Canale TCP2", "Canale TCP 0,1,2,3,....i canali devono essere univoci", "TCP 2 - Canale")]
        public int TCP2Channel;

        [PLCSketch.Controls.Browsable("Canale TCP3 Attivo", "Attiva connessione verso IP", "TCP 3 - Canale")]
        public bool TCP3Enabled;

        [PLCSketch.Controls.Browsable("TCP3 IP", "IP con cui connettersi", "TCP 3 - Canale")]
        public string TCP3IP;

        [PLCSketch.Controls.Browsable("TCP3 Porta", "Porta da 0-65535 con cui connetersi", "TCP 3 - Canale")]
        public int TCP3Port;

        [PLCSketch.Controls.Browsable("Canale TCP3", "Canale TCP 0,1,2,3,....i canali devono essere univoci", "TCP 3 - Canale")]
        public int TCP3Channel;

        public string ExportSynoptics;

        /// <summary>
        /// Defaults for a new panel. XmlSerializer also runs this constructor before reading a
        /// file, so any element missing from a saved panel keeps these values. Language, ForceWiFi,
        /// UseModbusPresetSingleRegister and SerialChannel keep their type defaults, and the WiFi
        /// strings stay null, which XmlSerializer omits on write.
        /// </summary>
        public OperatorTouchPanel()
        {
            this.Name = "Touch";
            this.IP = "192.168.1.169";
            this.ExportSynoptics = "";
            this.Autologin = true;
            this.MenuMode = false;
            this.FullScreenSynoptic = true;
            this.ShowAlarms = false;
            this.ShowAlarmsLog = false;
            this.ShowEventsLog = false;
            this.ShowSynoptics = false;
            this.SerialEnabled = false;
            this.ReadRetries = 2;
            this.WriteRetries = 0;
            this.Collision = false;
            this.SpeedRatio = 1.0f;
            this.SerialSettings = "9600,N,8,1";
            this.SerialReceiveTimeout = 350;
            this.EnableAnimations = true;
            this.TCP1Enabled = false;
            this.TCP1IP = "192.168.1.10";
            // 502 is the registered Modbus TCP port, matching the Modbus option on this class; all
            // three channels start disabled.
            this.TCP1Port = 502;
            this.TCP1Channel = 1;

            this.TCP2Enabled = false;
            this.TCP2IP = "192.168.1.11";
            this.TCP2Port = 502;
            this.TCP2Channel = 2;

            this.TCP3Enabled = false;
            this.TCP3IP = "192.168.1.12";
            this.TCP3Port = 502;
            this.TCP3Channel = 3;
        }

        /// <summary>
        /// Deep-copies the panel by serializing it to memory and reading it back, so the copy
        /// shares no objects with the original. Any failure is swallowed and returns null, so
        /// callers must check the result.
        /// </summary>
        public object Clone()
        {
            try
            {
                MemoryStream m = new MemoryStream();
                XmlSerializer xmlSerializer = new XmlSerializer(this.GetType());
                xmlSerializer.Serialize(m, this);
                // Rewinds the stream; without this, Deserialize would start at the end and fail,
                // and Clone would return null.
                m.Position = 0;
                return xmlSerializer.Deserialize(m) as OperatorTouchPanel;
            }
            catch
            {
                return null;
            }
        }
    }

    /// <summary>
    /// Startup subset of the panel options in property form, with Language as a string instead of
    /// the Languages enum. It has no name, IP or channel settings, and nothing shown here fills it
    /// from a panel.
    /// </summary>
    public class OperatorTouchPanelStartupConfiguration
    {
        public bool Autologin { get; set; }
        public bool FullScreenSynoptic { get; set; }
        public bool MenuMode { get; set; }
        public bool ShowSynoptics { get; set; }
        public bool ShowAlarmsLog { get; set; }
        public bool ShowEventsLog { get; set; }
        public bool ShowAlarms { get; set; }
        public int SerialReceiveTimeout { get; set; }
        public bool EnableAnimations { get; set; }
        public int ReadRetries { get; set; }
        public int WriteRetries { get; set; }
        public bool Collision { get; set; }
        public float SpeedRatio { get; set; }
        public string Language { get; set; }
        public bool UseModbusPresetSingleRegister { get; set; }

        public bool ForceWiFi { get; set; }
        public string WifiNetwork { get; set; }
        public string WifiPassword { get; set; }

        /// <summary>
        /// Follows the same steps as Save: the target file is created or truncated, the object is
        /// written with a serializer for its runtime type, and the stream is closed even when
        /// serialization throws.
        /// </summary>
        public static void SaveAsStartupXML(string filename, OperatorTouchPanelStartupConfiguration saveobject)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer xmlSerializer = new XmlSerializer(saveobject.GetType());
                xmlSerializer.Serialize(stream, saveobject);
            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
        }



    }
}
